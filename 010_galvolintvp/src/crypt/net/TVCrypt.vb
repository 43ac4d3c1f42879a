Imports talrevik.business.documentmanager.interfaces
Imports System.Security.Cryptography
Imports siCrypt

Namespace crypt.net
Public Class TVCrypt

#Region "Variablen und Konstanten"

    Public Shared crypt As siCrypt.siCrypt
    Public Shared enctype As encodingType

    Shared Sub New()
        crypt = New siCrypt.siCrypt()
        enctype = encodingType.UTF8
    End Sub

#End Region

#Region "Öffentliche Routinen"

    ''' <summary>
    ''' Diese Routine verschlüsselt die InputDatei sowie verschlüsselt die beSicheEnv+ Info als neue Datei.
    ''' </summary>
    ''' <param name="sInputBestand">Datei zum Verschlüsseln.</param>
    ''' <param name="sKey">Schlüssel zum Verschlüsseln</param>
    ''' <param name="sOutputBestand">Die Datei zum Speichern</param>
    Public Shared Function Encrypt(ByVal sInputBestand As String, ByVal sKey As String, ByVal sOutputBestand As String) As Boolean
        Encrypt = False
        CreateInstance()

        Encrypt = crypt.FileEncryptAESCryptRFC3565(sInputBestand, sOutputBestand, sKey)
    End Function

    ''' <summary>
    ''' Die Routine entschlüsselt die beSafe+ Umschlagsdatei
    ''' </summary>
    ''' <param name="sInputBestand">Die Datei zum Entschlüsseln</param>
    ''' <param name="sKey">Key der diese Datei anstatt des PassPhrases dechiffriert</param>
    ''' <param name="sOutputBestand">Die Ziel-Orinalnachrichtdatei</param>
    Public Shared Function Decrypt(ByVal sInputBestand As String, ByVal sKey As String, ByVal sOutputBestand As String) As Boolean
        Decrypt = False
        CreateInstance()

        Decrypt = crypt.FileDecryptAESCryptRFC3565(sInputBestand, sOutputBestand, sKey)                           'Behinhaltysdatei entschlüsseln oder welche nicht


    End Function

#End Region

    Private Shared Sub CreateInstance()
        crypt = New siCrypt.siCrypt()
    End Sub

End Class
End Namespace

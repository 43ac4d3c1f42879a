' Encrypts and decrypts document files in place, with a format-specific header at the start of the
' file that marks whether the file is encrypted and carries the case info and password. Derived
' classes supply the header object, the password and the file extension. The public Encrypt,
' Decrypt and IsEncrypted methods each open the file, read a fresh header and branch on its
' IsEncrypted flag. Encrypt and Decrypt write the result to a sibling temp file and swap it in
' under the original name only after both streams are closed. The protected stream overloads do
' the actual cipher work through Cryptor.
Imports galvolin.common.ramain
Imports galvolin.common.contracts.Exceptions
Imports talrevik.business.datenexport.crypt


Namespace Data
''' <summary>
''' Gemeinsame Codebasis für Dokument-Ver- und entschlüsselung, die ein separater 
''' Header vorhanden ist.
''' </summary>
Friend MustInherit Class CryptWithHeaderBase
    Implements IDMSDocumentCryption

#Region "Trace"

    Const EncryptionHeaderSeparator As Char = ","c
    Const NumEncryptionHeaderFields As Integer = 4

#End Region


#Region "Constructor"

    Protected Sub New()

    End Sub

#End Region

#Region "Properties"
    ''' <summary>
    ''' Called anew for every Encrypt, Decrypt and IsEncrypted call, so header state read from one
    ''' file never carries over to the next.
    ''' </summary>
    Protected MustOverride Function CreateHeaderInstance() As IEncryptionFileHeader
    Protected MustOverride Function GetEncryptedFileExtension() As String
#End Region
#Region "Verschlüsselungskram"

    ''' <summary>
    ''' A Nothing or empty result makes Encrypt return False without creating any file or changing
    ''' the original.
    ''' </summary>
    Protected MustOverride Function GetEncryptionPassword() As String

    ''' <summary>
    ''' verschlüsselt, wenn noch nicht verschlüsselt
    ''' </summary>
    Public Function Encrypt(ByVal ds As DataSources.DMSDocumentDataSourceBase, ByVal sFileName As String, Info As DMSCryptFileInfo) As Boolean Implements IDMSDocumentCryption.Encrypt
        ' Returns False when Info or Info.Akte is missing, the file does not exist or no password
        ' is available; returns True at once, without rewriting, when the header already reports
        ' encryption.
        Trace(clsDebug(), "CryptWithHeaderBase.Encrypt", sFileName)

        Dim result As Boolean

        If Not Info Is Nothing AndAlso Not Info.Akte Is Nothing AndAlso IO.File.Exists(sFileName) Then
            Dim sPassword As String

            ' Passwort suchen
            sPassword = GetEncryptionPassword()

            If Not String.IsNullOrEmpty(sPassword) Then
                Dim sFullName As String
                Dim sFullNameEncrypted As String


                sFullName = sFileName
                sFullNameEncrypted = sFullName & ".enc"

                ' Ver- bzw. Entschlüsseln ohne komplette Datei in den Speicher zu laden 
                ' Quelle/Ziel
                Dim OKEncodingOrDecoding As Boolean = False

                Using s As IO.FileStream = System.IO.File.OpenRead(sFullName)

                    ' headerInfo.Read must start at offset 0 so it sees the file's first bytes.
                    s.Seek(0, IO.SeekOrigin.Begin)

                    Dim headerInfo As IEncryptionFileHeader = Me.CreateHeaderInstance
                    headerInfo.Read(s)

                    ' Wenn schon codiert
                    If headerInfo.IsEncrypted Then

                        ' Dann ist die Passage fertig
                        Return True

                    End If

                    ' Verschlüsseln
                    Using outStream As IO.FileStream = System.IO.File.Create(sFullNameEncrypted)


                        headerInfo.Info = Info
                        headerInfo.Password = sPassword

                        ' The header goes out first, so the encrypted payload follows it in the
                        ' output file and Decrypt can read the header back before decrypting.
                        headerInfo.Write(outStream)

                        Try
                            ' Rewinds after the header read so that the whole original file,
                            ' including the bytes Read consumed, is encrypted.
                            s.Seek(0, IO.SeekOrigin.Begin)
                            Encrypt(s, outStream, sPassword)
                            Trace(clsDebug(), "CryptWithHeaderBase.Encrypt", "Ok")
                            OKEncodingOrDecoding = True
                        Catch ex As Exception
                            ErrorMessage(ex, True)
                            ' Removes the partial ".enc" file before rethrowing, so a failed run
                            ' leaves only the untouched original.
                            KillFileSilentlyEvenOnProcessEnd(sFullNameEncrypted)
                            Throw New RADMSException(String.Format("Fehler beim Verschlüsseln der Datei '{0}'", sFileName), ex)
                        End Try

                    End Using

                End Using

                ' Wenn alles O.K. dann jetzt auch die neue Dateien tauschen, 
                ' Ggf. Alte vorher löschen, wenn nicht geht muß es weitergehen
                If OKEncodingOrDecoding Then

                    ' Runs after both Using blocks have released their file handles. Example:
                    ' "a.pdf" is renamed "a.pdf.nocrypt", "a.pdf.enc" becomes "a.pdf", then
                    ' "a.pdf.nocrypt" is deleted if possible.
                    IO.File.Move(sFullName, sFullName & ".nocrypt")
                    IO.File.Move(sFullNameEncrypted, sFullName)

                    ' ggf. löschen, wenn nicht möglich bleibt halt die Datei da
                    KillFileSilentlyEvenOnProcessEnd(sFullName & ".nocrypt")
                End If
                result = OKEncodingOrDecoding
            End If
        Else
            result = False
        End If

        Return result

    End Function

    ''' <summary>
    ''' Returns the header's DMSCryptFileInfo when the file was encrypted and has been replaced by
    ''' its plaintext; returns Nothing when the file is missing or not encrypted, and leaves the
    ''' file unchanged in that case.
    ''' </summary>
    Public Function Decrypt(ByVal ds As DataSources.DMSDocumentDataSourceBase, ByVal sFileName As String) As DMSCryptFileInfo Implements IDMSDocumentCryption.Decrypt
        Trace(clsDebug(), "CryptWithHeaderBase.Decrypt", sFileName)

        Dim result As DMSCryptFileInfo = Nothing

        ' Achtung IO.File.exists geht nicht

        If RARuntime.Instance.RAFileExist(sFileName) Then

            Dim sPassword As String

            Dim sFullName As String
            Dim sFullNameDecrypted As String

            sFullName = sFileName
            sFullNameDecrypted = sFullName & ".dec"

            Dim exceptFromDecode As Exception = Nothing
            Dim OKEncodingOrDecoding As Boolean = False

            Using s As IO.FileStream = System.IO.File.OpenRead(sFullName)

                ' Type, schon verschlüsselt?
                Dim headerInfo As IEncryptionFileHeader = Me.CreateHeaderInstance()
                headerInfo.Read(s)

                ' Wenn verschlüsselt Key zum Entschlüsseln bestimmen
                If headerInfo.IsEncrypted Then

                    ' Anwender Infos  Aktennummer etc
                    result = headerInfo.Info

                    ' Passwort
                    sPassword = headerInfo.Password

                    ' Entschlüsseln
                    Using outStream As IO.FileStream = System.IO.File.Create(sFullNameDecrypted)

                        Try
                            ' No seek here, so decryption begins at the stream position left by
                            ' headerInfo.Read, just past the header.
                            Decrypt(s, outStream, sPassword)

                            Trace(clsDebug(), "CryptWithHeaderBase.Decrypt", "Ok")
                            OKEncodingOrDecoding = True
                        Catch ex As Exception
                            ' The exception is kept and handled after the Using blocks, so both
                            ' streams are closed before the ".dec" file is deleted.
                            exceptFromDecode = ex
                        End Try
                    End Using

                End If
            End Using

            If OKEncodingOrDecoding Then
                ' Same swap as in Encrypt: the original becomes ".encrypted", the ".dec" file
                ' takes its name, then the ".encrypted" copy is removed if possible.
                IO.File.Move(sFullName, sFullName & ".encrypted")
                IO.File.Move(sFullNameDecrypted, sFullName)
                ' ggf. löschen, wenn nicht möglich bleibt halt die Datei da
                KillFileSilentlyEvenOnProcessEnd(sFileName & ".encrypted")
            ElseIf Not exceptFromDecode Is Nothing Then
                ErrorMessage(exceptFromDecode, True)
                KillFileSilentlyEvenOnProcessEnd(sFullNameDecrypted)

                Throw New RADMSException(String.Format("Fehler beim Entschlüsseln der Datei '{0}'", sFileName), exceptFromDecode)
            End If
        End If

        Return result
    End Function

    ''' <summary>
    ''' Only reads the header; the file is opened read-only and never modified.
    ''' </summary>
    Public Function IsEncrypted(ByVal ds As DataSources.DMSDocumentDataSourceBase, ByVal sFileName As String) As Boolean Implements IDMSDocumentCryption.IsEncrypted

        Dim result As Boolean

        Using s As IO.FileStream = System.IO.File.OpenRead(sFileName)

            Dim headerInfo As IEncryptionFileHeader = Me.CreateHeaderInstance()
            headerInfo.Read(s)

            ' Wenn verschlüsselt Key zum Entschlüsseln bestimmen
            result = headerInfo.IsEncrypted
        End Using

        Return result

    End Function

    ''' <summary>
    ''' Derives the cipher key from the password with PasswordHelper.GetNewKey and turns Cryptor's
    ''' False result, together with the exception it reports, into a RADMSException; derived classes
    ''' may override this to use another cipher.
    ''' </summary>
    Protected Overridable Sub Encrypt(ByVal fsIn As System.IO.Stream, ByVal fsOut As System.IO.Stream, ByVal password As String)
        Dim key As String = PasswordHelper.GetNewKey(password)

        Dim oCryptor As New Cryptor()
        Dim ex As Exception = Nothing

        If Not oCryptor.EncryptUnclosedStream(fsIn, fsOut, key, ex) Then
            Throw New RADMSException("Fehler beim Verschlüsseln eine E-Akten Datei", ex)
        End If
    End Sub

    ''' <summary>
    ''' Mirror of the stream Encrypt: the same key derivation, so a password that encrypted a file
    ''' yields the key that decrypts it.
    ''' </summary>
    Protected Overridable Sub Decrypt(ByVal fsIn As System.IO.Stream, ByVal fsOut As System.IO.Stream, ByVal password As String)
        Dim key As String = PasswordHelper.GetNewKey(password)

        Dim oCryptor As New Cryptor()
        Dim ex As Exception = Nothing

        If Not oCryptor.DecryptUnclosedStream(fsIn, fsOut, key, ex) Then
            Throw New RADMSException("Fehler beim Entschlüsseln eine E-Akten Datei", ex)
        End If
    End Sub
#End Region
End Class
End Namespace

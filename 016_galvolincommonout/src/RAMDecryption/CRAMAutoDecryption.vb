' Removes encryption from files and returns the path of a new decrypted temp file. autoDecryptFile
' picks a routine by extension (.pdf, .enc, .ctf, .rmc, case-insensitive) and otherwise by the
' detected content type, catching every exception and reporting it through Helper.ErrorMessage.
' The PDF routine works through the PDF library's existing-document interface. The RMC and ENC
' routines decrypt into a temp file and then append the extension matching the detected content.
' On failure a routine returns Nothing or String.Empty, or throws, depending on the routine.
Imports System.IO
Imports galvolin.common.base.routines
Imports galvolin.common.out.Exceptions
Imports galvolin.common.out.General
Imports galvolin.common.out.Printing.PrintController
Imports galvolin.common.xptrace
Imports galvolin.common.ramain
Imports System.IO.File
Imports talrevik.business.datenexport.crypt
Imports galvolin.common.out.Rules

Namespace RAMDecryption

    Public Class CRAMAutoDecryption
        Private Shared _tracer As clsTraceNet = New clsTraceNet("CRAMAutoDecryption")

        ''' <summary>
        ''' Returns String.Empty when no routine applies or one throws, since decoutFile keeps its
        ''' initial value; the PDF routine can also yield Nothing, and no exception leaves this
        ''' method.
        ''' </summary>
        Public Shared Function autoDecryptFile(sAnyRAMCryptedFile As String, sPassWD As String) As String
            Dim decoutFile As String = String.Empty
            _tracer.funcIn("Input: {0}", sAnyRAMCryptedFile)
            Try
                Select Case Path.GetExtension(sAnyRAMCryptedFile).RANoNothing.ToLower()
                    Case ".pdf" : decoutFile = pdfDecryptFile(sAnyRAMCryptedFile, sPassWD)
                    Case ".enc" : decoutFile = encDecryptFile(sAnyRAMCryptedFile, sPassWD)
                    Case ".ctf" : decoutFile = ctfDecryptFile(sAnyRAMCryptedFile, sPassWD)
                    Case ".rmc" : decoutFile = rmcDecryptFile(sAnyRAMCryptedFile, sPassWD)
                    Case Else
                        ' Files without a known extension are classified by content; only PDF and
                        ' secured office types are handled.
                        Dim ft As FileType = RAFileHelper.GetFileType(sAnyRAMCryptedFile, "")
                        Select Case ft
                            Case FileType.PDF : decoutFile = pdfDecryptFile(sAnyRAMCryptedFile, sPassWD)
                            Case Else
                                If RAFileHelper.IsSecuredOfficeFileType(ft) Then
                                    decoutFile = officeDecryptFile(sAnyRAMCryptedFile, sPassWD)
                                End If
                        End Select
                End Select
            Catch ex As Exception
                Helper.ErrorMessage(ex, sAnyRAMCryptedFile, True)
            End Try
            _tracer.funcOut("Input: {0}, Output: {1}", sAnyRAMCryptedFile, decoutFile)
            Return decoutFile
        End Function

        ''' <summary>
        ''' Returns the path of a decrypted copy saved to a temp file, or Nothing when
        ''' RemoveEncryption does not succeed with the given password.
        ''' </summary>
        Public Shared Function pdfDecryptFile(sPDFCryptedFile As String, sPassWD As String) As String
            _tracer.funcIn("In: {0}", sPDFCryptedFile)
            Dim sPDFOutFile As String = Nothing
            Using cryptedPDF As IExistingPDFFileDocument = GeneralPDFLib.CreateExistingPDFFileDocumentInstance()
                With cryptedPDF
                    .Open(sPDFCryptedFile)
                    If .RemoveEncryption(sPassWD) Then
                        sPDFOutFile = General.FileSystem.GetTempFile(".pdf", "decrypted")
                        .Save(sPDFOutFile)
                    End If
                    .Close()
                End With
            End Using
            _tracer.funcOut("In: {0}, Out: {1}", sPDFCryptedFile, sPDFOutFile)
            ' File.Exists returns False for Nothing, so both a failed removal and a save that
            ' produced no file give Nothing.
            Return If(File.Exists(sPDFOutFile), sPDFOutFile, Nothing)
        End Function

        ''' <summary>
        ''' Opens and closes the file only to read its encryption flag.
        ''' </summary>
        Public Shared Function isEncryptedPDF(sPDFFile As String) As Boolean
            _tracer.funcIn("In: {0}", sPDFFile)
            Dim bIsEncrypted As Boolean = False
            Using checkedPDF As IExistingPDFFileDocument = GeneralPDFLib.CreateExistingPDFFileDocumentInstance()
                checkedPDF.Open(sPDFFile)
                With checkedPDF
                    bIsEncrypted = .IsEncrypted()
                    .Close()
                End With
            End Using
            _tracer.funcOut("In: {0}, Encrypted: {1}", sPDFFile, bIsEncrypted)
            Return bIsEncrypted
        End Function

        Public Shared Function officeDecryptFile(sOfficeCryptedFile As String, sPassWD As String) As String
            _tracer.funcIn("In: {0}", sOfficeCryptedFile)
            Dim sOfficeDecryptedFile As String = Nothing
            Throw New NotImplementedException("officeDecryptFile: Office Decryption is not implemented yet! -- " + sOfficeCryptedFile)
        End Function

        Public Shared Function ctfDecryptFile(sCTFCryptedFile As String, sPassWD As String) As String
            _tracer.funcIn("In: {0}", sCTFCryptedFile)
            Dim sCTFDecryptedFile As String = Nothing
            Throw New NotImplementedException("ctfDecryptFile: KTV-Decryption is not implemented yet! -- " + sCTFCryptedFile)
        End Function

        ''' <summary>
        ''' For files using the default encryption, the caller's password is replaced by one derived
        ''' from the file, and header versions of 3 or lower throw instead. The routine decrypts
        ''' into an extensionless temp file, renames it with the extension of its detected type and
        ''' returns String.Empty if no output file appears.
        ''' </summary>
        Public Shared Function rmcDecryptFile(sRMCCryptedFile As String, sPassWD As String) As String
            _tracer.funcIn("In: {0}", sRMCCryptedFile)
            Dim sRMCDecryptedFile As String = Nothing
            If SELVOLIO.SA.Central.Crypto.RMCryptor.IsDefaultEncryptionUsed(sRMCCryptedFile) Then
                If SELVOLIO.SA.Central.Crypto.RMCryptor.GetRMCHeaderVersion(sRMCCryptedFile) <= 3 Then
                    Throw New InvalidOperationException("rmcDecryptFile Fehler: RMC default Encryption needs email-envelop!!!")
                End If
                sPassWD = SELVOLIO.SA.Central.Crypto.RMCryptor.CreateDefaultPasswordForDecryption(sRMCCryptedFile)
            End If
            sRMCDecryptedFile = General.FileSystem.GetTempFile("", "decrypted")
            SELVOLIO.SA.Central.Crypto.RMCryptor.Decrypt(sRMCCryptedFile, sRMCDecryptedFile, sPassWD)
            If Exists(sRMCDecryptedFile) Then
                Dim ft = RAFileHelper.GetFileType(sRMCDecryptedFile, "")
                Dim sExtension As String = String.Empty
                ' An undetected type (NA) or an empty extension leaves the file name unchanged.
                If ft <> FileType.NA Then
                    sExtension = RAFileHelper.GetFileExtension(ft)
                End If
                If Not String.IsNullOrEmpty(sExtension) Then
                    File.Move(sRMCDecryptedFile, sRMCDecryptedFile + sExtension)
                    sRMCDecryptedFile += sExtension
                End If
            Else
                sRMCDecryptedFile = String.Empty
            End If
            _tracer.funcOut("In: {0}, Out: {1}", sRMCCryptedFile, sRMCDecryptedFile)
            Return sRMCDecryptedFile
        End Function

        ''' <summary>
        ''' Decrypts with a key derived from the password into a new temp file; FileMode.CreateNew
        ''' makes the open fail if that path already exists.
        ''' </summary>
        Public Shared Function encDecryptFile(sENCCryptedFile As String, sPassWD As String) As String
            _tracer.funcIn("In: {0}", sENCCryptedFile)
            Dim sENCDecryptedFile As String = Nothing
            Dim crypt As Cryptor = New Cryptor()
            Dim sKey As String = PasswordHelper.GetNewKey(sPassWD)
            Dim res As Boolean = False
            ' Sentinel: Decrypt may replace exResult, and if the message is still xxx after a
            ' failure, no exception came back and the temp path is returned without an extension.
            Dim exResult As Exception = New Exception("xxx")
            Using fsIn As FileStream = OpenRead(sENCCryptedFile)
                sENCDecryptedFile = General.FileSystem.GetTempFile("", "decrypted")
                Using fsOut = File.Open(sENCDecryptedFile, FileMode.CreateNew)
                    res = crypt.Decrypt(fsIn, fsOut, sKey, exResult)
                End Using
            End Using
            If res Then
                Dim ft = RAFileHelper.GetFileType(sENCDecryptedFile, "")
                Dim sExtension As String = String.Empty
                ' When the content type isn't detected, the extension in front of .enc in the
                ' source name is used: report.docx.enc gives .docx, while data.enc gives none, so
                ' no rename happens.
                If ft = FileType.NA Then
                    Dim i As Integer = sENCCryptedFile.ToLower().LastIndexOf(".enc")
                    If i >= 0 Then
                        sExtension = Path.GetExtension(sENCCryptedFile.Substring(0, i))
                    End If
                Else
                    sExtension = RAFileHelper.GetFileExtension(ft)
                End If
                If Not String.IsNullOrEmpty(sExtension) Then
                    File.Move(sENCDecryptedFile, sENCDecryptedFile + sExtension)
                    sENCDecryptedFile += sExtension
                End If
            Else
                ' The exception reported by Decrypt is rethrown; when called through
                ' autoDecryptFile it is caught and reported there.
                If exResult.Message <> "xxx" Then
                    Throw exResult
                End If
            End If
            _tracer.funcOut("In: {0}, Out: {1}", sENCCryptedFile, sENCDecryptedFile)
            Return sENCDecryptedFile
        End Function
    End Class

End Namespace

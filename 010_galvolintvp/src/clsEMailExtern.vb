' Packs one mail's data into an encrypted XML file and reads it back. WriteData makes sure the
' base folders exist under local application data, creates a per-mail subfolder, copies
' attachments and the body file into it, and points the data object's paths at those copies.
' CreateXMLfile then serializes the object to a temp file and encrypts it into a .ra file.
' ReadData and ReadXMLfile reverse this by decrypting to a temp file and deserializing, while
' RepairErrorFile only decrypts, keeping a plain copy. Errors go to sFehler and are shown in a
' message box by the public methods.
Imports galvolin.common
Imports galvolin.common.ramain

Public Class clsEMailExtern

#Region "Member Variables"
#End Region

#Region "Debug Mode"
#End Region

#Region "Public Classes"
#End Region

    ''' <summary>
    ''' Decrypts an encrypted mail file through a temp file and copies the plain result beside the
    ''' original with the extension .raclr, for example mail000000000042.ra gives
    ''' mail000000000042.raclr. Returns that path, or Nothing with sFehler set when decryption fails
    ''' or any step throws; File.Copy here does not overwrite, so an existing .raclr file causes
    ''' such a failure.
    ''' </summary>
    Public Function RepairErrorFile(ByVal filename As String, ByRef sFehler As String) As String
        Dim repairFileName As String = Nothing
        Dim srcStream As IO.Stream = Nothing
        Dim destStream As IO.Stream = Nothing
        Dim tempFile As String = Nothing
        Dim exError As Exception = Nothing

        Try
            srcStream = IO.File.OpenRead(filename)
            tempFile = IO.Path.GetTempFileName()
            destStream = IO.File.Open(tempFile, IO.FileMode.OpenOrCreate)
            Dim myEncrypt As New talrevik.business.datenexport.crypt.Cryptor
            Dim retvalis As Boolean = myEncrypt.Decrypt(srcStream, destStream, "YOUR_PASSPHRASE_HERE", exError)

            If retvalis Then
                repairFileName = filename.Replace(IO.Path.GetExtension(filename), ".raclr")
                IO.File.Copy(tempFile, repairFileName)
            Else
                If exError IsNot Nothing Then
                    sFehler = exError.Message
                End If
            End If

        Catch ex As Exception
            sFehler = ex.Message
            repairFileName = Nothing
        End Try

        ' Closes the temp stream before deleting the file, because an open file cannot be deleted.
        If destStream IsNot Nothing Then
            destStream.Dispose()
            IO.File.Delete(tempFile)
        End If
        If srcStream IsNot Nothing Then
            srcStream.Dispose()
        End If

        Return repairFileName
    End Function


#Region "Read/Write complete XML-File"

    ''' <summary>
    ''' Fills myKlasse from the encrypted file and returns True on success. A failure that
    ''' ReadXMLfile reports is cleared here, so the message box appears only for an exception that
    ''' escapes that call.
    ''' </summary>
    Public Function ReadData(ByRef myKlasse As clsOutlookEMailData, sPathName As String) As Boolean
        Dim bRet As Boolean = False
        Dim sFehler As String = Nothing

        Try
            If ReadXMLfile(sPathName, myKlasse, sFehler) Then
                bRet = True
            Else
                sFehler = Nothing
            End If

        Catch ex As Exception
            sFehler = ex.Message
        End Try

        If sFehler IsNot Nothing AndAlso sFehler.Length > 0 Then
            MsgBox(sFehler, MsgBoxStyle.OkOnly, "Senden an Outlook extern (read)")
        End If

        Return bRet
    End Function

    ''' <summary>
    ''' Stores the mail under LocalApplicationData\SELVOLIO\MailExtern in a folder named mail plus a
    ''' 12-digit timestamp, with the encrypted .ra file beside that folder. Returns the .ra path, or
    ''' Nothing.
    ''' </summary>
    Public Function WriteData(ByRef myKlasse As clsOutlookEMailData) As String
        ' The attachment and body paths in myKlasse are replaced with the copied locations, and
        ' because the parameter is ByRef the caller sees those new paths.
        Dim myFileName As String = Nothing
        Dim smyDir As String
        Dim myName As String
        Dim sSubDir As String

        Dim iErr As Integer
        Dim sFehler As String = Nothing

        Try
            ' versand.log serves as the marker that both folders already exist. When it is
            ' missing, each folder is checked and created in turn, and then the empty log is
            ' written so later calls skip these steps.
            smyDir = RARuntime.Instance.RAAddBackSlash(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData)) & "SELVOLIO"
            myName = smyDir & "\MailExtern\versand.log"
            If RARuntime.Instance.RAFileExist(myName) = 0 Then
                iErr = RARuntime.Instance.RADirExist(smyDir)
                If iErr = 0 Then
                    iErr = RARuntime.Instance.RACreatePath(smyDir) 'first Call
                    ' RADirExist is treated as nonzero when the folder exists, and RACreatePath as
                    ' 0 on success, so this flips the result to keep nonzero meaning ready.
                    If iErr = 0 Then iErr = 1 Else iErr = 0
                End If
                If iErr Then 'first Call
                    smyDir = smyDir & "\MailExtern"
                    iErr = RARuntime.Instance.RADirExist(smyDir)
                    If iErr = 0 Then
                        iErr = RARuntime.Instance.RACreatePath(smyDir) 'first Call
                        If iErr = 0 Then iErr = 1 Else iErr = 0
                    End If
                End If
                If iErr Then 'first Call
                    myName = smyDir & "\versand.log"
                    Dim myFile As IO.FileStream = IO.File.Open(myName, IO.FileMode.Create)
                    myFile.Dispose()
                    myFile.Close()
                    myFile = Nothing
                End If
            Else
                smyDir = smyDir & "\MailExtern"
                iErr = 1 'versand.log exists
            End If
            If iErr Then 'all directories exist
                ' From here on iErr means the opposite: 0 is success, matching RACreatePath.
                iErr = 0
                ' The subfolder name is "\mail" plus a 12-digit timestamp with one-second
                ' resolution.
                sSubDir = "\mail" & Datumszusatz()
                Do While IO.Directory.Exists(sSubDir)
                    sSubDir = "\mail" & Datumszusatz()
                Loop
                RARuntime.Instance.RACreatePath(smyDir & sSubDir)

                ' Waiting just over a second gives the next call in this process a later
                ' timestamp, so mails written in quick succession do not share a folder name.
                System.Threading.Thread.Sleep(1100)

                ' Only a mail with attachments or a body file needs the subfolder; otherwise iErr
                ' stays 0 and just the .ra file is written.
                If (myKlasse.arrAtt IsNot Nothing) Or (Not String.IsNullOrEmpty(myKlasse.sBodyFile)) Then
                    iErr = RARuntime.Instance.RACreatePath(smyDir & sSubDir)
                End If

                'copy attachments
                If myKlasse.arrAtt IsNot Nothing AndAlso iErr = 0 Then
                    ' Each attachment is handled on its own: a failure shows a message and moves
                    ' on, leaving that entry's original path in arrAtt.
                    For ii As Integer = 0 To UBound(myKlasse.arrAtt, 1)
                        Dim j As Integer

                        ' kopieren der Anlagen
                        Dim sAttName As String
                        Try
                            sAttName = smyDir & sSubDir & "\" & IO.Path.GetFileName(myKlasse.arrAtt(ii))
                            j = 0
                            ' das soll dann nicht abgeschnitten sein, wenn z.B. im Ordner bereits ein main.rtf liegt unnd rein mit Anlage kommt
                            While IO.File.Exists(sAttName)
                                ' Adds _1, _2 and so on before the extension until the name is
                                ' free, for example brief.pdf becomes brief_1.pdf; after 1000
                                ' tries this attachment is given up.
                                j = j + 1
                                sAttName = smyDir & sSubDir & "\" & IO.Path.GetFileNameWithoutExtension(myKlasse.arrAtt(ii)) & "_" & j.ToString & IO.Path.GetExtension(myKlasse.arrAtt(ii))
                                If j > 1000 Then
                                    Throw New Exception("file name generation failed")
                                End If
                            End While
                            IO.File.Copy(myKlasse.arrAtt(ii), sAttName)
                            ' Originals are deleted only when bDeleteAtts is set, and only after
                            ' the copy succeeded.
                            If myKlasse.bDeleteAtts Then
                                IO.File.Delete(myKlasse.arrAtt(ii))
                            End If
                            myKlasse.arrAtt(ii) = sAttName
                        Catch ex As Exception
                            MsgBox("Eine Anlage konnte nicht kopiert werden.")
                        End Try
                    Next
                End If

                'copy Mailbody
                If Not String.IsNullOrEmpty(myKlasse.sBodyFile) AndAlso iErr = 0 Then
                    myName = smyDir & sSubDir & "\" & IO.Path.GetFileName(myKlasse.sBodyFile)
                    Try
                        IO.File.Copy(myKlasse.sBodyFile, myName)
                        ' The body file is moved rather than copied: its source is deleted once
                        ' the copy exists.
                        IO.File.Delete(myKlasse.sBodyFile)
                        myKlasse.sBodyFile = myName
                    Catch ex As Exception
                        MsgBox("Der Mail-Body konnte nicht kopiert werden.")
                    End Try
                End If
                If iErr = 0 Then
                    myName = smyDir & sSubDir & ".ra"
                    If CreateXMLfile(myName, myKlasse, sFehler) Then
                        myFileName = myName
                    Else
                        ' A failure from CreateXMLfile is cleared, so no message box shows it and
                        ' the caller just receives Nothing.
                        sFehler = Nothing
                    End If
                End If
            End If

        Catch ex As Exception
            sFehler = ex.Message
        End Try

        If sFehler IsNot Nothing AndAlso sFehler.Length > 0 Then
            MsgBox(sFehler, MsgBoxStyle.OkOnly, "Senden an Outlook extern (write)")
        End If

        Return myFileName
    End Function

    '<summary>
    '     Daten einer Email werden lokal abgelegt
    '</summary>
    Public Function WriteData(ByRef myKlasse As clsOutlookEMailData, ByVal counter As Integer) As String
        ' Works like the other overload, except the subfolder name comes from counter padded to 12
        ' digits, for example 42 gives \mail000000000042. No timestamp or wait is involved, so
        ' distinct names depend on distinct counters.
        Dim myFileName As String = Nothing
        Dim smyDir As String
        Dim myName As String
        Dim sSubDir As String

        Dim iErr As Integer
        Dim sFehler As String = Nothing

        Try
            smyDir = RARuntime.Instance.RAAddBackSlash(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData)) & "SELVOLIO"
            myName = smyDir & "\MailExtern\versand.log"
            If RARuntime.Instance.RAFileExist(myName) = 0 Then
                iErr = RARuntime.Instance.RADirExist(smyDir)
                If iErr = 0 Then
                    iErr = RARuntime.Instance.RACreatePath(smyDir) 'first Call
                    If iErr = 0 Then iErr = 1 Else iErr = 0
                End If
                If iErr Then 'first Call
                    smyDir = smyDir & "\MailExtern"
                    iErr = RARuntime.Instance.RADirExist(smyDir)
                    If iErr = 0 Then
                        iErr = RARuntime.Instance.RACreatePath(smyDir) 'first Call
                        If iErr = 0 Then iErr = 1 Else iErr = 0
                    End If
                End If
                If iErr Then 'first Call
                    myName = smyDir & "\versand.log"
                    Dim myFile As IO.FileStream = IO.File.Open(myName, IO.FileMode.Create)
                    myFile.Dispose()
                    myFile.Close()
                    myFile = Nothing
                End If
            Else
                smyDir = smyDir & "\MailExtern"
                iErr = 1 'versand.log exists
            End If
            If iErr Then 'all directories exist
                iErr = 0

                sSubDir = "\mail" & counter.ToString("000000000000")
                If (myKlasse.arrAtt IsNot Nothing) Or (Not String.IsNullOrEmpty(myKlasse.sBodyFile)) Then
                    iErr = RARuntime.Instance.RACreatePath(smyDir & sSubDir)
                End If

                'copy attachments
                If myKlasse.arrAtt IsNot Nothing AndAlso iErr = 0 Then
                    For ii As Integer = 0 To UBound(myKlasse.arrAtt, 1)
                        Dim j As Integer

                        ' kopieren der Anlagen
                        Dim sAttName As String
                        Try
                            sAttName = smyDir & sSubDir & "\" & IO.Path.GetFileName(myKlasse.arrAtt(ii))
                            j = 0
                            ' das soll dann nicht abgeschnitten sein, wenn z.B. im Ordner bereits ein main.rtf liegt unnd rein mit Anlage kommt
                            While IO.File.Exists(sAttName)
                                j = j + 1
                                sAttName = smyDir & sSubDir & "\" & IO.Path.GetFileNameWithoutExtension(myKlasse.arrAtt(ii)) & "_" & j.ToString & IO.Path.GetExtension(myKlasse.arrAtt(ii))
                                If j > 1000 Then
                                    Throw New Exception("file name generation failed")
                                End If
                            End While
                            IO.File.Copy(myKlasse.arrAtt(ii), sAttName)
                            If myKlasse.bDeleteAtts Then
                                IO.File.Delete(myKlasse.arrAtt(ii))
                            End If
                            myKlasse.arrAtt(ii) = sAttName
                        Catch ex As Exception
                            MsgBox("Eine Anlage konnte nicht kopiert werden.")
                        End Try
                    Next
                End If

                'copy Mailbody
                If Not String.IsNullOrEmpty(myKlasse.sBodyFile) AndAlso iErr = 0 Then
                    myName = smyDir & sSubDir & "\" & IO.Path.GetFileName(myKlasse.sBodyFile)
                    Try
                        IO.File.Copy(myKlasse.sBodyFile, myName)
                        IO.File.Delete(myKlasse.sBodyFile)
                        myKlasse.sBodyFile = myName
                    Catch ex As Exception
                        MsgBox("Der Mail-Body konnte nicht kopiert werden.")
                    End Try
                End If
                If iErr = 0 Then
                    myName = smyDir & sSubDir & ".ra"
                    If CreateXMLfile(myName, myKlasse, sFehler) Then
                        myFileName = myName
                    Else
                        sFehler = Nothing
                    End If
                End If
            End If

        Catch ex As Exception
            sFehler = ex.Message
        End Try

        If sFehler IsNot Nothing AndAlso sFehler.Length > 0 Then
            MsgBox(sFehler, MsgBoxStyle.OkOnly, "Senden an Outlook extern (write)")
        End If

        Return myFileName
    End Function


    ''' <summary>
    ''' Serializes myKlasse to XML in a temp file and then encrypts that file into filename. Returns
    ''' the Encrypt result, with sFehler set from the reported error or from any exception.
    ''' </summary>
    Private Function CreateXMLfile(ByVal filename As String, ByRef myKlasse As clsOutlookEMailData, ByRef sFehler As String) As Boolean
        Dim retval As Boolean = False
        Dim writer As IO.StreamWriter = Nothing
        Dim srcStream As IO.Stream = Nothing
        Dim encFile As IO.Stream = Nothing
        Dim exError As Exception = Nothing
        Dim tempFile As String = Nothing

        Try
            tempFile = IO.Path.GetTempFileName
            writer = New IO.StreamWriter(tempFile)
            Dim x As New Xml.Serialization.XmlSerializer(GetType(clsOutlookEMailData))
            x.Serialize(writer, myKlasse)
            ' The writer must be closed before the temp file is reopened for reading, so the XML
            ' is fully flushed and the file is no longer locked.
            If writer IsNot Nothing Then
                writer.Dispose()
                writer.Close()
                writer = Nothing
            End If

            srcStream = IO.File.OpenRead(tempFile)
            encFile = IO.File.Open(filename, IO.FileMode.OpenOrCreate)
            Dim myEncrypt As New talrevik.business.datenexport.crypt.Cryptor
            retval = myEncrypt.Encrypt(srcStream, encFile, "YOUR_PASSPHRASE_HERE", exError)

            If Not retval Then
                If exError IsNot Nothing Then
                    sFehler = exError.Message
                End If
            End If

        Catch ex As Exception
            sFehler = ex.Message
        End Try

        If encFile IsNot Nothing Then
            encFile.Dispose()
            encFile.Close()
        End If
        If srcStream IsNot Nothing Then
            srcStream.Dispose()
            srcStream.Close()
        End If
        If writer IsNot Nothing Then
            writer.Dispose()
            writer.Close()
        End If
        ' The plain XML temp file is removed whenever one was created, on success and on failure
        ' alike.
        If Not String.IsNullOrEmpty(tempFile) Then
            IO.File.Delete(tempFile)
        End If

        Return retval
    End Function

    ''' <summary>
    ''' Decrypts filename into a temp file and deserializes the XML into myKlasse. Returns False
    ''' with sFehler set on failure; myKlasse is assigned only after deserialization succeeds.
    ''' </summary>
    Private Function ReadXMLfile(ByVal filename As String, ByRef myKlasse As clsOutlookEMailData, ByRef sFehler As String) As Boolean
        Dim retval As Boolean
        Dim srcStream As IO.Stream = Nothing
        Dim destStream As IO.Stream = Nothing
        Dim tempFile As String = Nothing
        Dim exError As Exception = Nothing

        Try
            srcStream = IO.File.OpenRead(filename)
            tempFile = IO.Path.GetTempFileName()
            destStream = IO.File.Open(tempFile, IO.FileMode.OpenOrCreate)
            Dim myEncrypt As New talrevik.business.datenexport.crypt.Cryptor
            Dim retvalis As Boolean = myEncrypt.Decrypt(srcStream, destStream, "YOUR_PASSPHRASE_HERE", exError)

            If retvalis Then
                Dim x As Xml.Serialization.XmlSerializer
                ' When decryption leaves the target stream unreadable, the XML is read back from
                ' the temp file instead. The character reference for 0x15 is replaced first,
                ' because XML 1.0 does not allow that character even as a reference.
                If Not destStream.CanRead Then
                    Dim content = IO.File.ReadAllText(tempFile)
                    content = content.Replace("&#x15;", "§") 'Replacement von ASCII 21 durch §
                    destStream = New IO.MemoryStream(Text.Encoding.UTF8.GetBytes(content))
                End If
                x = New Xml.Serialization.XmlSerializer(GetType(clsOutlookEMailData))
                myKlasse = DirectCast(x.Deserialize(destStream), clsOutlookEMailData)
                retval = True
            Else
                If exError IsNot Nothing Then
                    sFehler = exError.Message
                End If
            End If

        Catch ex As Exception
            sFehler = ex.Message
        End Try

        ' Disposes whichever stream destStream holds by now, possibly the memory copy, before
        ' deleting the temp file.
        If destStream IsNot Nothing Then
            destStream.Dispose()
            destStream.Close()
            IO.File.Delete(tempFile)
        End If
        If srcStream IsNot Nothing Then
            srcStream.Dispose()
            srcStream.Close()
        End If

        Return retval
    End Function

    ''' <summary>
    ''' Shows the name and text of an XML node that the serializer could not map to a field.
    ''' </summary>
    Private Sub serializer_UnknownNode(ByVal sender As Object, ByVal e As Xml.Serialization.XmlNodeEventArgs)
        MsgBox("Unknown Node:" + e.Name + vbTab + e.Text)
    End Sub

    Private Sub serializer_UnknownAttribute(ByVal sender As Object, ByVal e As Xml.Serialization.XmlAttributeEventArgs)
        Dim attr As System.Xml.XmlAttribute = e.Attr
        MsgBox("Unknown attribute " & attr.Name + "='" + attr.Value + "'")
    End Sub

    ''' <summary>
    ''' Twelve digits: two each for year, month, day, hour (24-hour), minute and second.
    ''' </summary>
    Private Function Datumszusatz() As String
        Datumszusatz = Now.ToString("yyMMddHHmmss")
    End Function

#End Region

End Class

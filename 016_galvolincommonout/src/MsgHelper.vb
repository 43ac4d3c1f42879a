' Rebuilds an Outlook .msg file as a new message in the temp folder and returns the new file's
' path. msgCrackToMsg reads a temporary copy with MsgReader and transfers sender, subject, bodies,
' sent time, importance, recipients and file attachments into a MsgKit.Email, which it saves.
' getTempFolder supplies a fresh folder for the extracted attachments. Both that folder and the
' copy are removed once saving succeeds or fails.
Imports System.IO
Imports MsgKit.Enums
Imports MsgReader.Outlook
Public Class MsgHelper
   Public Shared Function msgCrackToMsg(ByVal sMsgSrcFile As String) As String
      Dim attachmentsfolder As String = Nothing
      Dim retval As String = Nothing

      ' Both temp names keep the source name and add a suffix. For C:\in\mail.msg the output is
      ' mail.msg.xxx.msg and the working copy is mail.msg.x.msg, both in the temp path; the copy
      ' overwrites any earlier one.
      Dim sMsgOutputFile As String = IO.Path.Combine(IO.Path.GetTempPath, IO.Path.GetFileName(sMsgSrcFile & ".xxx.msg"))
      Dim sCopyMsg As String = IO.Path.Combine(IO.Path.GetTempPath, IO.Path.GetFileName(sMsgSrcFile & ".x.msg"))

      ' Files deleted in the Finally block. Only the working copy is added, so the output file
      ' stays for the caller.
      Dim templist As New List(Of String)
      Try

         IO.File.Copy(sMsgSrcFile, sCopyMsg, True)
         templist.Add(sCopyMsg)


         ' MsgReader opens the copy, never the source file itself.
         Dim msg As New Storage.Message(sCopyMsg, IO.FileAccess.ReadWrite)

         Using mail As New MsgKit.Email(New MsgKit.Sender(msg.Sender.Email, msg.Sender.DisplayName), msg.Subject)

            mail.BodyHtml = msg.BodyHtml
            mail.BodyRtf = msg.BodyRtf
            mail.BodyText = msg.BodyText
            mail.SentOn = msg.SentOn?.LocalDateTime

            ' Importance is mapped value by value; when the source has none, the MsgKit default is
            ' kept.
            If msg.Importance.HasValue AndAlso CInt(msg.Importance) = MsgReader.Outlook.MessageImportance.High Then
               mail.Importance = MsgKit.Enums.MessageImportance.IMPORTANCE_HIGH
            ElseIf msg.Importance.HasValue AndAlso CInt(msg.Importance) = MsgReader.Outlook.MessageImportance.Low Then
               mail.Importance = MsgKit.Enums.MessageImportance.IMPORTANCE_LOW
            ElseIf msg.Importance.HasValue AndAlso CInt(msg.Importance) = MsgReader.Outlook.MessageImportance.Normal Then
               mail.Importance = MsgKit.Enums.MessageImportance.IMPORTANCE_NORMAL
            End If

            ' Every recipient is added as a To recipient, whatever its role in the source message.
            For Each rc As Storage.Recipient In msg.Recipients
               mail.Recipients.AddTo(rc.Email, rc.DisplayName)
            Next

            Try
               For Each attachment As Object In msg.Attachments
                  If attachmentsfolder Is Nothing Then
                     attachmentsfolder = getTempFolder()

                  End If
                  Dim sTempAttachFile As String = String.Empty

                  ' Only items whose type is exactly Storage.Attachment are carried over; any
                  ' other attachment object is dropped.
                  If attachment.GetType = GetType(Storage.Attachment) Then
                     Dim att As Storage.Attachment = TryCast(attachment, Storage.Attachment)
                     sTempAttachFile = IO.Path.GetFullPath(IO.Path.Combine(attachmentsfolder, IO.Path.GetFileName(att.FileName)))
                     ' The resolved path must lie inside the attachment folder. A file name that
                     ' would resolve elsewhere is skipped instead of written.
                     Dim sAttachBase As String = IO.Path.GetFullPath(attachmentsfolder).TrimEnd(IO.Path.DirectorySeparatorChar) & IO.Path.DirectorySeparatorChar
                     If Not sTempAttachFile.StartsWith(sAttachBase, StringComparison.OrdinalIgnoreCase) Then
                        Continue For
                     End If
                     ' Attachments named NAMENLOS.TXT, in any letter case, are left out.
                     If att.FileName.ToUpper = "NAMENLOS.TXT" Then
                        Continue For
                     End If
                     IO.File.WriteAllBytes(sTempAttachFile, att.Data)
                     mail.Attachments.Add(sTempAttachFile, -1, att.IsInline, att.ContentId)
                  End If

               Next

               mail.Save(sMsgOutputFile)

               ' retval stays Nothing if Save produced no file, so callers must check for Nothing.
               If IO.File.Exists(sMsgOutputFile) Then
                  retval = sMsgOutputFile
               End If

            Finally
               Try
                  ' Cleanup errors are swallowed, so they never replace the result or an error
                  ' from saving.
                  If templist.Count > 0 Then
                     For Each s As String In templist
                        Try
                           IO.File.Delete(s)
                        Catch ex As Exception
                        End Try
                     Next
                     If Not attachmentsfolder Is Nothing Then
                        Directory.Delete(attachmentsfolder, True)
                     End If
                  End If
               Catch ex As Exception
               End Try

            End Try
         End Using

      Catch ex As Exception
         Throw ex
      End Try

      Return retval

   End Function

   Private Shared Function getTempFolder() As String
      ' A new GUID as the folder name keeps separate calls from sharing or deleting each other's
      ' attachment files.
      Dim foldername As String = IO.Path.Combine(IO.Path.GetTempPath, System.Guid.NewGuid.ToString)
      IO.Directory.CreateDirectory(foldername)
      Return foldername
   End Function
End Class

' Restores missing files of mail attachments by taking them again out of the parent email document
' they came from. Execute calls doReprod, which takes a file lock and walks every Akte returned by
' ExternCalls. For each Akte it maps all documents by RecordID, and for each child document whose
' own file is gone, needToBeReprod hands back one cached clsAnEmail for the parent. That object
' extracts the parent's attachments once into a GUID temp folder, matches one by lowercase file
' name and passes its path to ReplaceARFileAndCrypt. The Finally of each Akte deletes every parent
' copy and extraction folder, and clsMyLogger writes progress to one timestamped log file.
Option Explicit On

Imports System
Imports System.Collections.Generic
Imports System.Runtime.Caching
Imports galvolin.bu.dms.Data.DataSources
Imports Selvolio.Context.DI.Framework
Imports galvolin.common
Imports galvolin.common.ramain
Imports galvolin.common.out

Namespace Data.Maintainance.General
    Friend Class clsReprodMailAnlagen
        Implements IMaintainanceJob

#Region "Konstante Felder"
        ''' <summary>
        ''' Only the file name; TheLockFile places it under the shared data path. If FileLock.Lock
        ''' on that path returns False, doReprod stops with a WhyCannotExecute message.
        ''' </summary>
        Private Const C_LOCKFILE As String = "ReprodMailAnlagen.lck"
#End Region

#Region "Konstante Properties"

#End Region

#Region "Membervariablen"
        Private _Cancel As Boolean
#End Region

#Region "Membervariablen-Properties"

#End Region

#Region "Memberfunktionen"
        ''' <summary>
        ''' Filled by init at construction from Tools.GetTempPath. That directory is created up
        ''' front, and clsAnEmail later makes its GUID folders under the same temp path.
        ''' </summary>
        Private _sTmpPath As String
        ''' <summary>
        ''' Stays empty until doReprod fails to get the lock, and is then returned by
        ''' WhyCannotExecute.
        ''' </summary>
        Private _sWhyCannotExecute As String = String.Empty
#End Region

#Region "Ereignisfunktionen"

#End Region


#Region "Endklasse: Logging"
        ''' <summary>
        ''' Shared, process-wide file logger: the log file name is fixed on first use, so every
        ''' later run in the same process appends to that one file.
        ''' </summary>
        Public Class clsMyLogger
            Private Const C_LOGFILE_FORMAT As String = "ReprodMailAnlagen-{0}.log"
            Private Shared _theLogger As log4net.ILog = Nothing
            Private Shared _theLogFile As String = ""

            ''' <summary>
            ''' Built lazily once and cached in _theLogFile. Colons in Now.ToString() are replaced
            ''' because they are not allowed in Windows file names, so a time part like 14:05:09
            ''' becomes 14_05_09.
            ''' </summary>
            Private Shared ReadOnly Property TheLogFile As String
                Get
                    If String.IsNullOrEmpty(_theLogFile) Then
                        _theLogFile = IO.Path.Combine(
                        Tools.LogfilePath,
                        String.Format(C_LOGFILE_FORMAT, Now.ToString().Replace(":", "_")))
                    End If
                    Return _theLogFile
                End Get
            End Property


            ''' <summary>
            ''' Opens, appends and closes the file on every call, so each line is on disk as soon as
            ''' the call returns.
            ''' </summary>
            Public Shared Sub log(ByVal sLogText As String)
                Using sw As IO.StreamWriter = IO.File.AppendText(TheLogFile)
                    sw.WriteLine(sLogText)
                End Using
            End Sub

            ''' <summary>
            ''' Writes only the exception message, without type or stack trace.
            ''' </summary>
            Public Shared Sub logErr(ByVal ex As Exception)
                Using sw As IO.StreamWriter = IO.File.AppendText(TheLogFile)
                    sw.WriteLine(ex.Message)
                End Using
            End Sub
        End Class
#End Region

#Region "Endklasse: EMail"
        ''' <summary>
        ''' Represents one parent email. On the first reconstructAttachmentFor it extracts the
        ''' attachments and caches a map from lowercase file name to extracted path, so all children
        ''' of the same parent share one extraction. reset removes the parent copy and the
        ''' extraction folder.
        ''' </summary>
        Public Class clsAnEmail
            Private _sAttachmentPath As String
            Private _dicAttachments As Dictionary(Of String, String)
            Public Property TheDocRecID As Long
            Public Property TheDoc As DMSDocumentFields
            Public Property TheFilePath As String
            Public Property TheExt As String

            ''' <summary>
            ''' sFilePath is the original-file copy obtained in needToBeReprod, and sExt is the
            ''' lowercased extension (".msg" or ".emessage") that init dispatches on.
            ''' </summary>
            Public Sub New(doc As DMSDocumentFields, sFilePath As String, sExt As String)
                Me.TheDoc = doc
                Me.TheDocRecID = doc.RecordID
                Me.TheFilePath = sFilePath
                Me.TheExt = sExt
                _sAttachmentPath = String.Empty
                _dicAttachments = New Dictionary(Of String, String)
            End Sub

            ''' <summary>
            ''' Deletes the parent file copy and the whole extraction folder recursively. Errors are
            ''' swallowed so that resetParentMails can go on with the other mails.
            ''' </summary>
            Public Sub reset()
                Try
                    If IO.File.Exists(Me.TheFilePath) Then
                        IO.File.Delete(Me.TheFilePath)
                    End If

                    If Not String.IsNullOrEmpty(_sAttachmentPath) Then
                        IO.Directory.Delete(_sAttachmentPath, True)
                    End If
                Catch ex As Exception

                End Try
            End Sub

            ''' <summary>
            ''' First tries an exact match on the lowercase file name of DateinameOrg:
            ''' "C:\x\Rechnung.PDF" gives "rechnung.pdf". If there is no match and exactly one
            ''' attachment was extracted, that one is used whatever its name. With two attachments
            ''' such as "a.pdf" and "b.doc" and no match, the result is empty and nothing is
            ''' restored.
            ''' </summary>
            Private Function tryFindAttachmentKey(doc As DMSDocumentFields, ds As DMSDocumentDataSourceBase) As String
                Dim sKey As String = IO.Path.GetFileName(doc.DateinameOrg).ToLower()
                If (_dicAttachments.ContainsKey(sKey)) Then
                    Return sKey
                End If

                If (_dicAttachments.Count = 1) Then
                    For Each key As String In _dicAttachments.Keys
                        Return key
                    Next
                End If
                Return String.Empty
            End Function

            ''' <summary>
            ''' Triggers extraction (only on the first call), picks the attachment, and hands its
            ''' extracted path with doc.Dateiname to ReplaceARFileAndCrypt. Returns True only when a
            ''' key was found; exceptions from the data source go up to dispatchReprodForDS.
            ''' </summary>
            Public Function reconstructAttachmentFor(doc As DMSDocumentFields, ds As DMSDocumentDataSourceBase) As Boolean
                Dim bRet As Boolean = False

                init()

                Dim sFoundKey As String = tryFindAttachmentKey(doc, ds)
                If (Not String.IsNullOrEmpty(sFoundKey)) Then
                    Dim theOrgDoc As DMSDocument = New DMSDocument(doc)
                    ds.ReplaceARFileAndCrypt(
                                        doc,
                                        _dicAttachments(sFoundKey),
                                        doc.Dateiname)
                    clsReprodMailAnlagen.clsMyLogger.log(String.Format("reconstructAttachmentFor(): {0} - von {1} zu {2}", doc.RecordID, sFoundKey, doc.Dateiname))
                    bRet = True
                Else
                    clsReprodMailAnlagen.clsMyLogger.log(String.Format("reconstructAttachmentFor(): {0} - {1} keine echte Anlage von der Mail", doc.RecordID, sFoundKey))
                    bRet = False
                End If

                Return bRet
            End Function

            ''' <summary>
            ''' A non-empty _sAttachmentPath means extraction has already run, so later children of
            ''' the same parent reuse the existing map.
            ''' </summary>
            Private Sub init()
                If (Not String.IsNullOrEmpty(_sAttachmentPath)) Then
                    Return
                End If

                Dim sGUID As String = Guid.NewGuid().ToString()
                _sAttachmentPath = IO.Path.Combine(
                                                Tools.GetTempPath(),
                                                sGUID)

                If Not IO.Directory.Exists(_sAttachmentPath) Then
                    IO.Directory.CreateDirectory(_sAttachmentPath)
                End If

                ' Exact, case-sensitive comparisons; they work because needToBeReprod lowercases
                ' the extension. Any other extension is only logged, the map stays empty and
                ' tryFindAttachmentKey returns empty.
                If (Me.TheExt = ".msg") Then
                    Me.extractMsg()
                    Return
                End If

                If (Me.TheExt = ".emessage") Then
                    Me.extractEMessage()
                    Return
                End If

                clsReprodMailAnlagen.clsMyLogger.log(String.Format("reconstructAttachmentFor(): {0} - {1} Mailformat unbekannt.", Me.TheDocRecID, Me.TheFilePath))
            End Sub

            ''' <summary>
            ''' Saves attachments only when the body is not RichText and at least one attachment
            ''' exists. Any exception is swallowed, and the Finally still maps whatever files were
            ''' already saved.
            ''' </summary>
            Private Sub extractMsg()
                Try
                    Using outl As MSOutlookWrapper = New MSOutlookWrapper()
                        Dim msg As MSOutlookWrapper.MailItem = outl.CreateItemFromTemplate(Me.TheFilePath)
                        If (msg.BodyFormat <> MSOutlookWrapper.OlBodyFormat.olFormatRichText AndAlso CType(msg.Attachments, List(Of MSOutlookWrapper.Attachment)).Count > 0) Then
                            Dim sBody As String = msg.HTMLBody
                            For Each attachemnt As MSOutlookWrapper.Attachment In CType(msg.Attachments, List(Of MSOutlookWrapper.Attachment))
                                Dim sFileName As String = IO.Path.GetFileName(attachemnt.FileName)
                                ' Reducing the name with GetFileName and skipping empty, "." and
                                ' ".." keeps every saved file directly inside the extraction
                                ' folder.
                                If (String.IsNullOrEmpty(sFileName) OrElse sFileName = "." OrElse sFileName = "..") Then
                                    Continue For
                                End If
                                Dim sFilaPath As String = IO.Path.Combine(Me._sAttachmentPath, sFileName)
                                ' Attachments referenced in the HTML body as "cid:<name>" are
                                ' treated as inline content and not saved. For example, a body
                                ' containing cid:image001.png leaves image001.png out of the map.
                                If (sBody.IndexOf("cid:" & attachemnt.FileName, StringComparison.CurrentCultureIgnoreCase) < 0) Then
                                    attachemnt.SaveAsFile(sFilaPath)
                                End If
                            Next
                        End If

                        msg.Dispose()
                    End Using
                Catch ex As Exception

                Finally
                    mapAttachments()
                End Try
            End Sub

            ''' <summary>
            ''' No local error handling: an exception from EMessageWrapper goes up to
            ''' dispatchReprodForDS, which logs it and counts the document as not restored.
            ''' </summary>
            Private Sub extractEMessage()
                Dim emessage As EMessageWrapper = New EMessageWrapper(Me.TheFilePath)
                emessage.ExtractAttachments(Me._sAttachmentPath)
                mapAttachments()
            End Sub

            ''' <summary>
            ''' Reads only the top level of the folder. Keys are lowercase file names, so two files
            ''' differing only in case keep the first one found.
            ''' </summary>
            Private Sub mapAttachments()
                Dim attachments() As String = IO.Directory.GetFiles(Me._sAttachmentPath, "*.*", IO.SearchOption.TopDirectoryOnly)
                For Each attachment As String In attachments
                    Dim sKey As String = IO.Path.GetFileName(attachment).ToLower()
                    If Not Me._dicAttachments.ContainsKey(sKey) Then
                        Me._dicAttachments.Add(sKey, attachment)
                    End If
                Next
            End Sub
        End Class
#End Region

#Region "Konstruktor"
        ''' <summary>
        ''' Makes sure the temp directory exists before any run.
        ''' </summary>
        Public Sub New()
            init()
        End Sub
#End Region

#Region "Kernfunktionalität"
        ''' <summary>
        ''' Returns False only when the lock is already held. Exceptions inside the loop are caught
        ''' and the result is still True. iCountAkte counts only Akten with at least one restored
        ''' file: Akten restoring 3, 0 and 2 give iCountDoc 5 and iCountAkte 2.
        ''' </summary>
        Private Function doReprod() As Boolean
            Dim lstAkten As List(Of Aktennummer) = New List(Of Aktennummer)()
            Dim iCountAkte As Long = 0
            Dim iCountDoc As Long = 0
            Dim oFLock As FileLock = Nothing
            Dim oWaitThread As WaitThread = New WaitThread("Emailanlagen wiederherstellen...")
            Try
                clsReprodMailAnlagen.clsMyLogger.log("doReprod(): start Wiederherstellung...")
                oFLock = New FileLock(Me.TheLockFile)
                If (Not oFLock.Lock()) Then
                    oFLock.Dispose()
                    oFLock = Nothing
                    _sWhyCannotExecute = "ReprodMailAnlangen: bereits von einem anderen Prozess/Arbeitsplatz gestartet"
                    Return False
                End If

                oWaitThread.Start()
                lstAkten = ExternCalls.GetAktenWithDocuments()

                For Each akte As Aktennummer In lstAkten
                    ' Updates the caption of the progress window started above so the current Akte
                    ' is visible.
                    oWaitThread.Caption.Value = String.Format("Akte {0} - Emailanlagen wiederherstellen...", akte.Akte)
                    Dim iDoc As Long = dispatchReprodForAkte(akte)
                    iCountDoc += iDoc
                    iCountAkte += IIf(iDoc > 0, 1, 0)
                Next

            Catch ex As Exception

            Finally
                ' Also runs on the early return after a failed lock, so the wait thread is
                ' interrupted and totals of 0 are logged in that case too.
                oWaitThread.Interrupt()
                If oFLock IsNot Nothing Then
                    oFLock.Dispose()
                    oFLock = Nothing
                End If
                clsReprodMailAnlagen.clsMyLogger.log(String.Format("doReprod(): Es wurden insgesamt {0} Mailanlagen in {1} Akten wiederhergestellt.", iCountDoc, iCountAkte))
                clsReprodMailAnlagen.clsMyLogger.log("doReprod(): Wiederherstellung beendet.")
            End Try
            Return True
        End Function

        ''' <summary>
        ''' Uses one data source per Akte. dicDocs lets children find their parent record, and
        ''' dicParentEmails caches one clsAnEmail per parent. Returns the number of restored
        ''' documents, and exceptions are logged with the count reached so far returned.
        ''' </summary>
        Private Function dispatchReprodForAkte(akte As Aktennummer) As Long
            Dim dicDocs As Dictionary(Of Long, DMSDocumentFields) = Nothing
            Dim dicParentEmails As Dictionary(Of Long, clsAnEmail) = Nothing
            Dim iCountDoc As Long = 0

            Try
                clsReprodMailAnlagen.clsMyLogger.log("dispatchReprodForAkte() IN: " & akte.Akte)
                dicDocs = New Dictionary(Of Long, DMSDocumentFields)()
                dicParentEmails = New Dictionary(Of Long, clsAnEmail)()

                Using dds As DMSDocumentDataSourceBase = DMSDocumentDataSourceBase.CreateNewDefaultDataSource()
                    Using docs As DMSDocumentList = New DMSDocumentList(dds)
                        Dim iNumDocs As Integer = docs.QueryDocuments(akte)
                        ' Returning here still runs the Finally, which logs a total of 0 for this
                        ' Akte.
                        If (iNumDocs <= 0) Then Return iCountDoc

                        ' The map must be complete before the loop, because a child may come
                        ' before its parent in the list. A duplicate RecordID makes Dictionary.Add
                        ' throw, which ends this Akte in the Catch.
                        createDSMap(docList:=docs, dicDocs:=dicDocs)
                        For Each doc As DMSDocumentFields In docs
                            If dispatchReprodForDS(
                                                ds:=dds,
                                                doc:=doc,
                                                dicDocs:=dicDocs,
                                                dicParentEmails:=dicParentEmails) Then
                                iCountDoc += 1
                            End If
                        Next
                    End Using
                End Using

            Catch ex As Exception
                clsReprodMailAnlagen.clsMyLogger.logErr(ex)
            Finally
                ' Deletes the temp copies and extraction folders of every parent touched in this
                ' Akte, on success or failure.
                If dicDocs IsNot Nothing Then
                    dicDocs.Clear()
                    dicDocs = Nothing
                    resetParentMails(dicParentEmails)
                    dicParentEmails = Nothing
                End If
                clsReprodMailAnlagen.clsMyLogger.log(String.Format("doReprod(): Es wurden insgesamt {0} Mailanlagen in Akte {1} wiederhergestellt.", iCountDoc, akte.Akte))
                clsReprodMailAnlagen.clsMyLogger.log("dispatchReprodForAkte() OUT: " & akte.Akte)
            End Try

            Return iCountDoc
        End Function

        ''' <summary>
        ''' Handles one document. Any exception is logged and the document counts as not restored,
        ''' so the loop in dispatchReprodForAkte goes on with the next one.
        ''' </summary>
        Private Function dispatchReprodForDS(ds As DMSDocumentDataSourceBase,
                                             doc As DMSDocumentFields,
                                             dicDocs As Dictionary(Of Long, DMSDocumentFields),
                                             dicParentEmails As Dictionary(Of Long, clsAnEmail)) As Boolean
            Dim bRet As Boolean = False
            Try
                Dim oEmail As clsAnEmail = Me.needToBeReprod(
                                                    ds:=ds,
                                                    doc:=doc,
                                                    dicDocs:=dicDocs,
                                                    dicParentEmails:=dicParentEmails)
                If (oEmail Is Nothing) Then
                    Return False
                End If

                clsReprodMailAnlagen.clsMyLogger.log(String.Format("dispatchReprodForDS() IN: {0} - {1} {2}", doc.RecordID, doc.Aktennummer, doc.Bemerkung))
                bRet = oEmail.reconstructAttachmentFor(doc, ds)
                clsReprodMailAnlagen.clsMyLogger.log(String.Format("dispatchReprodForDS() OUT: {0} - {1} {2}", doc.RecordID, doc.Aktennummer, doc.Bemerkung))
            Catch ex As Exception
                clsReprodMailAnlagen.clsMyLogger.logErr(ex)
                clsReprodMailAnlagen.clsMyLogger.log(String.Format("dispatchReprodForDS() OUT: Fehler {0} - {1} {2}", doc.RecordID, doc.Aktennummer, doc.Bemerkung))
            End Try
            Return bRet
        End Function

        ''' <summary>
        ''' Returns Nothing when the document has no parent (ParentDocRecordID 0), when its file
        ''' already exists at GetFilePath, when the parent is not among this Akte's documents, or
        ''' when the parent's stored file is not .emessage or .msg. Otherwise it returns the
        ''' parent's clsAnEmail, creating and caching it on first use.
        ''' </summary>
        Private Function needToBeReprod(ds As DMSDocumentDataSourceBase,
                                        doc As DMSDocumentFields,
                                        dicDocs As Dictionary(Of Long, DMSDocumentFields),
                                        dicParentEmails As Dictionary(Of Long, clsAnEmail)) As clsAnEmail

            Dim sFilePath As String = String.Empty

            Dim sParentFilePath As String = String.Empty
            Dim sParentExt As String = String.Empty
            If (doc.ParentDocRecordID = 0) Then Return Nothing
            sFilePath = ds.GetFilePath(doc.Dateiname, "", True, "")
            If (IO.File.Exists(sFilePath)) Then Return Nothing
            ' This branch is taken when the parent record is not among the documents loaded for
            ' this Akte.
            If (Not dicDocs.ContainsKey(doc.ParentDocRecordID)) Then
                clsReprodMailAnlagen.clsMyLogger.log(
                    String.Format(
                        "needToBeReprod(): {0}, {1}, {2} --> muss möglicherweise rekonstukiert werden, aber das Elterndokument ist in der Akte zu finden.",
                        doc.RecordID, doc.Aktennummer, doc.Bemerkung))
                Return Nothing
            Else
                '''''' Parent Email is correct ?
                Dim parentDoc As DMSDocumentFields = dicDocs(CType(doc.ParentDocRecordID, Integer))
                sParentFilePath = ds.GetFilePath(parentDoc.Dateiname, "", True, "")
                ' Lowercased so clsAnEmail.init can compare exactly, for example "Mail.MSG" gives
                ' ".msg".
                sParentExt = IO.Path.GetExtension(sParentFilePath).ToLower()
                If (sParentExt <> ".emessage" AndAlso sParentExt <> ".msg") Then
                    clsReprodMailAnlagen.clsMyLogger.log(
                    String.Format(
                        "needToBeReprod(): {0}, {1}, {2} --> muss möglicherweise rekonstukiert werden, aber das Elterndokument {3} ist keine EMail bzw. nicht mehr im Emailformat.",
                        doc.RecordID, doc.Aktennummer, doc.Bemerkung, parentDoc.RecordID))
                    Return Nothing
                Else
                    Dim oAEmail As clsAnEmail = Nothing
                    If dicParentEmails.ContainsKey(parentDoc.RecordID) Then
                        oAEmail = dicParentEmails(parentDoc.RecordID)
                    Else
                        '''''' Parent File (EMLZIP) sichern
                        Dim theParent As DMSDocument = New DMSDocument(parentDoc)
                        ' sParentFilePath is replaced by the original-file copy. That copy is what
                        ' clsAnEmail reads and what reset deletes, while the extension still comes
                        ' from the stored path.
                        sParentFilePath = theParent.GetDMSFile(DMSDocument.FileCopyType.OrgFileCopy)
                        oAEmail = New clsAnEmail(
                            doc:=parentDoc,
                            sFilePath:=sParentFilePath,
                            sExt:=sParentExt)
                        dicParentEmails.Add(parentDoc.RecordID, oAEmail)
                    End If
                    Return oAEmail
                End If
            End If
        End Function
#End Region

#Region "private Convenience Helper"
        ''' <summary>
        ''' The lock lives in the "ar" folder of the shared data path, so other processes using the
        ''' same path see it too.
        ''' </summary>
        Private ReadOnly Property TheLockFile() As String
            Get
                Return IO.Path.Combine(RARuntime.Instance.RAPlatz.sDatPath, "ar\" & C_LOCKFILE)
            End Get
        End Property

        Private Sub init()
            Me._sTmpPath = Tools.GetTempPath()
            If Not IO.Directory.Exists(_sTmpPath) Then
                IO.Directory.CreateDirectory(_sTmpPath)
            End If
        End Sub

        ''' <summary>
        ''' Keys every document by RecordID; Add throws on a duplicate ID.
        ''' </summary>
        Private Sub createDSMap(docList As List(Of DMSDocumentFields), dicDocs As Dictionary(Of Long, DMSDocumentFields))
            For Each doc As DMSDocumentFields In docList
                dicDocs.Add(doc.RecordID, doc)
            Next
        End Sub

        ''' <summary>
        ''' Deletes every mail's temp data, then empties the dictionary. Errors are swallowed so
        ''' cleanup never fails the Akte.
        ''' </summary>
        Private Sub resetParentMails(dic As Dictionary(Of Long, clsAnEmail))
            Try
                For Each mail As clsAnEmail In dic.Values
                    mail.reset()
                Next
                dic.Clear()
            Catch ex As Exception

            End Try

        End Sub
#End Region

#Region "IMaintainanceJob-Implementation"
        ''' <summary>
        ''' Always True; whether a run is possible is decided only in Execute, through the lock.
        ''' </summary>
        Public ReadOnly Property CanExecute As Boolean Implements IMaintainanceJob.CanExecute
            Get
                Return True
            End Get
        End Property

        Public ReadOnly Property DisplayName As String Implements IMaintainanceJob.DisplayName
            Get
                Return "ReprodMailAnlagen: Wiederherstellung von fehlenden/verschwundenen Dateien von Mailanlagen. (Die Existenz und Referenz zu der Hauptnachricht sind vorrausgesetzt.)"
            End Get
        End Property

        ''' <summary>
        ''' False means another process or workstation holds the lock; the reason is then in
        ''' WhyCannotExecute.
        ''' </summary>
        Public Function Execute() As Boolean Implements IMaintainanceJob.Execute
            Return Me.doReprod()
        End Function

        Public ReadOnly Property Name As String Implements IMaintainanceJob.Name
            Get
                Return "ReprodMailAnlagen"
            End Get
        End Property

        Public ReadOnly Property WhyCannotExecute As String Implements IMaintainanceJob.WhyCannotExecute
            Get
                Return Me._sWhyCannotExecute
            End Get
        End Property

        ''' <summary>
        ''' No properties are supported: Nothing is returned for any name.
        ''' </summary>
        Public Function GetProperty(propertyName As String) As Object Implements IMaintainanceJob.GetProperty
            Return Nothing
        End Function

        ''' <summary>
        ''' Ignores every property name and value.
        ''' </summary>
        Public Sub SetProperty(propertyName As String, value As Object) Implements IMaintainanceJob.SetProperty

        End Sub

        ''' <summary>
        ''' Only stores the flag in _Cancel.
        ''' </summary>
        Public Property Cancel As Boolean Implements IMaintainanceJob.Cancel
            Get
                Return _Cancel
            End Get
            Set(value As Boolean)
                _Cancel = value
            End Set
        End Property

#End Region
    End Class
End Namespace

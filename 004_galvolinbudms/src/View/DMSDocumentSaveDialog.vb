' Saves a document's fields either through the E-Akte archive dialog or, when the document's save
' destinations do not include the DMS, through an ELO save dialog. ShowDialog checks that the DMS
' can start and that the files exist, and picks a data source. The source is either the document's
' own or a newly created default one, which it disposes afterwards. It then adjusts the flags and
' shows DMSDocumentSaveDialogArchive, re-raising that dialog's BeforeAddItem and PdfFileRequired
' events with itself as sender. Save, a Friend method, converts a scan, stores the main document
' with its selected attachments or only the attachments, and can send the result to the WebAkte.
' PrintFiles prints the saved documents when the archive dialog asks for it.
Imports System.IO
Imports galvolin.common.ramain
Imports galvolin.common.contracts
Imports galvolin.bu.dms.Data
Imports galvolin.bu.dms.Data.DataSources
Imports galvolin.bu.dms.ui
Imports System.Text
Imports galvolin.common.out
Imports System.Runtime.InteropServices
Imports System.Drawing
Imports System.Data.SqlClient
Imports System.ComponentModel
Imports Selvolio.Conversion.Interface

Namespace View


    ''' <summary>
    ''' Holds the options, flags and events shared between the caller and the archive dialog. Only
    ''' ShowDialog shows UI directly; Save and SaveSelectedAttachmentOnly do the storing.
    ''' </summary>
    Public Class DMSDocumentSaveDialog


        ''' <summary>
        ''' Carries the dialog form to CenterDialog handlers, so they can position it before it is
        ''' shown modally.
        ''' </summary>
        Public Class CenterEvntArgs : Inherits EventArgs
            Public Sub New(oForm As Form)
                m_oForm = oForm
            End Sub
            Private m_oForm As Form
            Public ReadOnly Property Dialog As Form
                Get
                    Return m_oForm
                End Get
            End Property
        End Class


        ''' <summary>
        ''' Bit flags combined with Or and tested with HasFlag or Contains. Some members span more
        ''' than one bit, so testing them requires every one of their bits to be set.
        ''' </summary>
        <Flags>
        Public Enum DMSDocumentSaveDialogFlags As Integer
            DefaultView = 0
            ShowPostkorbControls = 1 << 0
            ShowAttachmentsControls = 1 << 1
            ''' <summary>
            ''' Evaluates to 1 Or 4 = 5, so setting it also sets ShowPostkorbControls.
            ''' HasFlag(ShowSofortnachrichten) is true only when both bits 0 and 2 are set.
            ''' </summary>
            ShowSofortnachrichten = ShowPostkorbControls Or 1 << 2
            HideWebAkte = 1 << 3
            ShowPrintControls = 1 << 4
            ShowOCRControls = 1 << 5
            DKSDirectionLockUserInput = 1 << 6
            ''' <summary>
            ''' Die Auswahl der mobilen App der Gegenseite wird unterdrückt.
            ''' </summary>
            HideSend2GoMandantApp = 1 << 7
            LockAktennummer = 1 << 8
            ''' <summary>
            ''' Evaluates to 512 Or 256 = 768, so it implies LockAktennummer. A value of only 256
            ''' does not satisfy HasFlag(ShowAsDokumentMetaDatenDialog).
            ''' </summary>
            ShowAsDokumentMetaDatenDialog = 1 << 9 Or 1 << 8
            HideDateControl = 1 << 10
            ShowReceiptStampControls = 1 << 11
        End Enum

        ''' <summary>
        ''' Selects the branch in ConvertFile. PdfOcr and PdfAOcr have no case there, so they yield
        ''' Nothing, and Save then keeps the original file name.
        ''' </summary>
        Friend Enum ScanSaveFormat As Integer
            Original = 0
            Text = 1
            RTF = 2
            PDF = 3
            PdfOcr = 4
            PdfAOcr = 5
        End Enum

        Public Delegate Sub OnCenterDialog(sender As Object, e As CenterEvntArgs)

        ''' <summary>
        ''' Raised just before the archive dialog's ShowDialog call, with the dialog form in the
        ''' event arguments.
        ''' </summary>
        Public Event CenterDialog As OnCenterDialog

        ''' <summary>
        ''' Re-raised from the archive dialog with this object as sender instead of the dialog.
        ''' </summary>
        Public Event BeforeAddItem As AbsenderEmpfaenger.BeforeAddItemDelegate

        ''' <summary>
        ''' Raised for printed files through the handler that PrintFiles passes to frmPrintSetup,
        ''' with this object as sender.
        ''' </summary>
        Public Event PrintingFile As EventHandler(Of PrintFileEventArgs)


        ''' <summary>
        ''' Raised from Save whenever the document being saved reports an added document. The same
        ''' handler also records a copy of that document's fields in Save's result list.
        ''' </summary>
        Public Event DMSDocumentAdded As EventHandler(Of DMSDocumentEventArgs)
        ''' <summary>
        ''' Forwarded from the archive dialog with this object as sender.
        ''' </summary>
        Public Event PdfFileRequired As EventHandler(Of PdfFileRequiredEventArgs)

        Private m_ShowFlags As DMSDocumentSaveDialogFlags

        Private m_DialogVisible As Boolean = True

        ''' <summary>
        ''' Returns Cancel when the database or the files are unavailable, Abort when an exception
        ''' occurs, and otherwise the result of the dialog or of the ELO save.
        ''' </summary>
        Public Function ShowDialog(DMSDocumentFields As DMSDocumentFields, DialogFlags As DMSDocumentSaveDialogFlags) As DialogResult

            ' A non-zero result from canStartDMS is treated as the database not being reachable,
            ' so nothing is shown besides the message box.
            If ExternCalls.canStartDMS("") <> 0 Then
                RARuntime.Instance.RAMsgBoxEx("Die E-Akte-Datenbank wurde nicht gefunden!", "E-Akte Speicherdialog", MessageBoxButtons.OK)
                Return DialogResult.Cancel
            ElseIf Not checkFilesExistWithHint(DMSDocumentFields, Nothing) Then
                Return DialogResult.Cancel
            End If
            ' Outside the metadata-dialog mode (bits 8 and 9 both set), the instant-message flag
            ' is forced on, which also turns on the Postkorb controls bit. For example,
            ' DefaultView (0) becomes 5.
            If Not DialogFlags.HasFlag(DMSDocumentSaveDialogFlags.ShowAsDokumentMetaDatenDialog) Then
                DialogFlags = DialogFlags Or DMSDocumentSaveDialogFlags.ShowSofortnachrichten
            End If
            Try
                Dim result As DialogResult = DialogResult.Cancel
                ' Used as is when the caller passes plain DMSDocumentFields rather than a
                ' DMSDocument, because only a DMSDocument carries its own destinations and data
                ' source.
                Dim saveDestinations As EnumSaveDestinations = DMSDocument.SaveDestinationsDefault
                Dim doc As DMSDocument = TryCast(DMSDocumentFields, DMSDocument)
                Dim datasource As DMSDocumentDataSourceBase = Nothing
                Dim datasourceIsLocal As Boolean = False
                ' Ownership rule: a document's data source belongs to the document and is left
                ' alone, whereas the default source created in the Else branch is marked local so
                ' the outer Finally disposes it.
                If Not doc Is Nothing Then
                    datasource = doc.DataSource
                    saveDestinations = doc.SaveDestinations
                Else
                    datasource = DMSDocumentDataSourceBase.CreateNewDefaultDataSource
                    datasourceIsLocal = True
                End If

                Try

                    ' The DMS destination leads to the archive dialog; any other destination set
                    ' goes through SaveInELO without the archive dialog.
                    If saveDestinations.Contains(EnumSaveDestinations.DMS) Then

                        ' Print controls are added only while IstInEntwicklung reports this key,
                        ' and only for documents whose Quelle is RAE_Post.
                        If IstInEntwicklung("AK17-12") Then
                            '' Show Print options ============================
                            Select Case DMSDocumentFields.Quelle
                                Case DMSDocumentFields.EnumQuelle.RAE_Post
                                    DialogFlags = DialogFlags Or DMSDocumentSaveDialogFlags.ShowPrintControls
                            End Select
                        End If

                        If Not doc Is Nothing Then
                            ' Clears just the attachment bit with And Not when the document has no
                            ' attachments. For example, flags 7 become 5 and the other bits stay
                            ' untouched.
                            If doc.Attachments.Count.Equals(0) AndAlso DialogFlags.Contains(DMSDocumentSaveDialogFlags.ShowAttachmentsControls) Then
                                DialogFlags = DialogFlags And Not DMSDocumentSaveDialogFlags.ShowAttachmentsControls
                            End If
                        End If

                        ' The Using block disposes the dialog after it closes, including after
                        ' printing has finished.
                        Using dialog As New DMSDocumentSaveDialogArchive(Me, DMSDocumentFields)

                            ' The lambdas are kept in variables so that the exact same delegate
                            ' instances can be removed in the Finally block. Each one replaces the
                            ' dialog as sender with this object.
                            Dim beforeAddItemHandler As AbsenderEmpfaenger.BeforeAddItemDelegate = Sub(sender, e) RaiseEvent BeforeAddItem(Me, e)
                            AddHandler dialog.BeforeAddItem, beforeAddItemHandler
                            Dim pdfFileRequiredHandler As EventHandler(Of PdfFileRequiredEventArgs) = Sub(sender, e) RaiseEvent PdfFileRequired(Me, e)
                            AddHandler dialog.PdfFileRequired, pdfFileRequiredHandler
                            Try
                                dialog.DataSource = datasource
                                dialog.DialogFlags = DialogFlags
                                ' Raised before ShowDialog so a handler can move the form while it
                                ' is still hidden.
                                RaiseEvent CenterDialog(Me, New CenterEvntArgs(dialog))
                                result = dialog.ShowDialog()

                                If result = DialogResult.OK Then
                                    ' Printing needs all three conditions: the print-controls
                                    ' flag, the user's PrintDocument choice, and a non-null
                                    ' SavedDocuments list. The dialog's bounds are passed on to
                                    ' place the print setup window.
                                    If DialogFlags.Contains(DMSDocumentSaveDialogFlags.ShowPrintControls) AndAlso dialog.PrintDocument AndAlso dialog.SavedDocuments IsNot Nothing Then
                                        Me.PrintFiles(datasource, dialog.SavedDocuments, dialog.PrintOptions, New Rectangle(dialog.Location, dialog.Size))
                                    End If
                                End If
                            Finally
                                ' Runs even if ShowDialog or PrintFiles throws, so the handlers
                                ' are always detached before the dialog is disposed.
                                RemoveHandler dialog.BeforeAddItem, beforeAddItemHandler
                                RemoveHandler dialog.PdfFileRequired, pdfFileRequiredHandler
                            End Try
                        End Using
                    Else
                        ' SaveInELO needs a full DMSDocument. When only fields were given, a
                        ' temporary document is built on the local data source and disposed right
                        ' after the save.
                        Dim disposeDoc = False
                        If doc Is Nothing Then
                            doc = New DMSDocument(datasource, DMSDocumentFields)
                            disposeDoc = True
                        End If
                        Try
                            result = Me.SaveInELO(doc)
                        Finally
                            If disposeDoc Then doc.Dispose()
                        End Try
                    End If

                Finally
                    ' Disposes only the data source created in this method; it is set to Nothing
                    ' so it cannot be used after disposal.
                    If datasourceIsLocal And Not datasource Is Nothing Then
                        datasource.Dispose()
                        datasource = Nothing
                    End If
                End Try
                ' The confirmation is shown only on OK. While the toggle is active it is
                ' additionally suppressed on mobile boxes, and the title depends on whether the
                ' user is read-only.
                If result = DialogResult.OK Then
                    If IstInEntwicklung("#190AK") Then
                        'nicht bei mobilen Racoon-Apps!
                        If Not Main.Settings.IsMobileBox Then
                            RARuntime.Instance.RAMsgBoxEx($"Das Dokument wurde in die Akte {DMSDocumentFields.Aktennummer} gespeichert.", If(Main.Settings.IsReadOnlyUser, "Speichern in E-Postfach", "Speichern in E-Akte"), MessageBoxButtons.OK)
                        End If
                    Else
                        RARuntime.Instance.RAMsgBoxEx($"Das Dokument wurde in die Akte {DMSDocumentFields.Aktennummer} gespeichert.", If(Main.Settings.IsReadOnlyUser, "Speichern in E-Postfach", "Speichern in E-Akte"), MessageBoxButtons.OK)
                    End If
                End If
                Return result
            Catch ex As Exception
                ' Any exception from the whole save path is shown here and turned into Abort,
                ' which lets callers tell a failure apart from a user cancel.
                ErrorMessageWithMessagebox(ex)
                Return DialogResult.Abort
            End Try
        End Function

        ''' <summary>
        ''' Uses DefaultView (0), which the main overload still extends with ShowSofortnachrichten.
        ''' </summary>
        Public Function ShowDialog(DMSDocumentFields As DMSDocumentFields) As DialogResult
            Return Me.ShowDialog(DMSDocumentFields, DMSDocumentSaveDialogFlags.DefaultView)
        End Function

        ''' <summary>
        ''' Builds a file list that runs parallel to SavedDocuments, with Nothing in place of null
        ''' fields or of documents that have no file, so the positions match. Printing starts only
        ''' if at least one real file was found. For example, three documents where the second has
        ''' no file give [f1, Nothing, f3] and copyCount 2.
        ''' </summary>
        Private Sub PrintFiles(datasource As DMSDocumentDataSourceBase, SavedDocuments As IEnumerable(Of DMSDocumentFields), printWithDialog As Boolean, displayRectangle As Rectangle)
            Dim FileCollection As New List(Of String)(SavedDocuments.Count)
            Dim copyCount As Integer
            ' A single DMSDocument is reused; Copy overwrites its fields on every pass, and it is
            ' disposed after printing.
            Using doc As New DMSDocument(datasource)
                copyCount = 0
                For Each docFields As DMSDocumentFields In SavedDocuments
                    If Not docFields Is Nothing Then
                        doc.Copy(docFields)
                        Dim file As String = doc.GetDMSFile(DMSDocument.FileCopyType.OrgFileCopy)
                        If Not String.IsNullOrEmpty(file) Then
                            FileCollection.Add(file)
                            copyCount += 1
                        Else
                            FileCollection.Add(Nothing)
                        End If
                    Else
                        FileCollection.Add(Nothing)
                    End If
                Next

                ' Passed into frmPrintSetup so that each printing notification reaches this
                ' object's PrintingFile subscribers with this object as sender.
                Dim printingHandler As EventHandler(Of PrintFileEventArgs) = Sub(sender As Object, e As PrintFileEventArgs)
                                                                                 RaiseEvent PrintingFile(Me, e)
                                                                             End Sub

                If copyCount > 0 Then
                    ' printWithDialog comes from the archive dialog's PrintOptions and decides
                    ' whether the printer setup dialog appears first.
                    If printWithDialog Then
                        frmPrintSetup.PrintFilesWithPrinterSetupDialog(Me, FileCollection.ToArray, displayRectangle, Me, printingHandler)
                    Else
                        frmPrintSetup.PrintFiles(FileCollection.ToArray, True, Me, printingHandler, Nothing, Nothing)
                    End If
                End If
            End Using
        End Sub

        ''' <summary>
        ''' Speichert das uebergebene Dokument in die ELO Datenbank.
        ''' </summary>
        ''' <param name="doc">das  Dokument, welches gespeichert werden soll.</param>
        Private Function SaveInELO(doc As DMSDocument) As DialogResult

            ' Remains Cancel unless the ELO dialog returns something else.
            Dim result As DialogResult = DialogResult.Cancel

            '' Das DMSDocument verhält sich wie ein Outlook. 
            '' es speichert, direkt wenn Save/SaveAs aufgerufen wird, in die Datenbank. 
            '' Anders als Outlook wird jedoch nur gespeichert in den
            '' Zustand, den es beim Öffnen hatte. 

            doc.Save(False)

            ' Copies the document's metadata into the ELO object shown by ELOSaveDialog, so the
            ' user starts from the archived values.
            Dim eloData As New ELO
            eloData.AbsenderEmpfaenger = doc.AbsenderEmpfaenger
            eloData.Aktennummer = New Aktennummer(doc.Akte)
            eloData.Bemerkung = doc.Bemerkung
            eloData.Date = doc.Dokumentdatum
            eloData.Diktatzeichen = doc.Diktatzeichen
            ' The short pool name is derived from the data source's DatPath together with the
            ' file's pool path.
            eloData.ShortPoolName = Main.GetShortPool(doc.DataSource.DatPath, doc.Akte.PoolPath)
            eloData.Rubrik = doc.Rubrik
            eloData.Schlagwort = doc.Schlagwort
            eloData.Source = doc.SourceModule

            ' A GUID-named subfolder keeps the friendly file names of separate calls from
            ' colliding in the temp directory.
            Dim path As String = GetTempPath()
            Dim subPath As String = path.CombinePath(Guid.NewGuid.ToString)

            RARuntime.Instance.RACreatePath(subPath)

            ' Sized for the main file plus one entry per attachment; the main file is always added
            ' first.
            Dim files As List(Of String)
            If doc.Attachments Is Nothing Then
                files = New List(Of String)(1)
            Else
                files = New List(Of String)(1 + doc.Attachments.Count)
            End If
            files.Add(doc.GetDMSFile(DMSDocument.FileCopyType.OrgFileCopy, subPath.CombinePath(doc.GetFriendlyFileName)))

            If Not doc.Attachments Is Nothing Then
                ' Each attachment is opened as its own DMSDocument, so that its original file can
                ' be copied under its friendly name into the same subfolder.
                For Each attachment As DMSDocument.Attachment In doc.Attachments
                    Using attachmentDoc As New DMSDocument(attachment.DMSDocFields)
                        files.Add(attachmentDoc.GetDMSFile(DMSDocument.FileCopyType.OrgFileCopy, subPath.CombinePath(attachmentDoc.GetFriendlyFileName)))
                    End Using
                Next
            End If
            eloData.Files = files.ToArray

            Using dialog As New ELOSaveDialog

                dialog.ELOData = eloData

                result = dialog.ShowDialog
            End Using

            ' Files that GetDMSFile returned from inside the archive are only traced, never
            ' deleted. The temp copies are deleted, and the folder itself is scheduled for removal
            ' when the process ends.
            For Each file As String In files
                If doc.DataSource.IstImArchiv(file) Then
                    clsDebug().Trace(XPtraceSysDebug.acthouse1, "SaveInELO", $"Datei ""{file}"" ist keine temporäre Datei: GetDMSFile muss überprüft werden")
                Else
                    MyFile.KillFile(file, False)
                End If
            Next
            subPath.KillDirectoryOnProcessEnd()
            Return result
        End Function

        ''' <summary>
        ''' Returns the path of a converted file, the input path for Original, or Nothing. Nothing
        ''' tells Save to keep the original file.
        ''' </summary>
        Private Function ConvertFile(file As String, format As ScanSaveFormat) As String
            Dim result As String = Nothing
            Select Case format
                Case ScanSaveFormat.Original
                    result = file
                ' The converter receives a new temp path with a .pdf extension, and its return
                ' value replaces that path as the result.
                Case ScanSaveFormat.PDF
                    Using conversion As New galvolin.common.out.FileConversion
                        result = GetTempFile(".pdf", "$ea")
                        result = conversion.Convert(file, result, PreviewType.PDF)
                    End Using
                Case ScanSaveFormat.RTF
                    ' OCR runs only when a local engine exists; otherwise the result stays
                    ' Nothing. The completion message appears whenever OCR ran, and a missing or
                    ' empty output produces a further note and Nothing.
                    Using ocr As IOCR = Factories.CreateOCREngineLocalIfAny()
                        If ocr IsNot Nothing Then
                            result = ocr.OCRExportToFileSync(file, OcrExportFileType.Rtf)
                            RARuntime.Instance.RAMsgBoxEx("OCR Erkennung (RTF) wurde beendet", MsgBoxStyle.Information, "OCR Erkennung RTF")
                            If String.IsNullOrEmpty(result) OrElse Not System.IO.File.Exists(result) Then
                                RARuntime.Instance.RAMsgBoxEx("Das Dokument enthält keinen zu erkennenden Text, Orginaldatei wird gespeichert!", MsgBoxStyle.Information, "OCR Erkennung RTF")
                                result = Nothing
                            End If
                        End If
                    End Using
                Case ScanSaveFormat.Text
                    ' Same flow as the RTF branch, but exporting plain text.
                    Using ocr As IOCR = Factories.CreateOCREngineLocalIfAny()
                        If ocr IsNot Nothing Then
                            result = ocr.OCRExportToFileSync(file, OcrExportFileType.Txt)
                            RARuntime.Instance.RAMsgBoxEx("OCR Erkennung (TXT) wurde beendet", MsgBoxStyle.Information, "OCR Erkennung TXT")
                            If String.IsNullOrEmpty(result) OrElse Not System.IO.File.Exists(result) Then
                                RARuntime.Instance.RAMsgBoxEx("Das Dokument enthält keinen zu erkennenden Text, Orginaldatei wird gespeichert!", MsgBoxStyle.Information, "OCR Erkennung RTF")
                                result = Nothing
                            End If
                        End If
                    End Using
            End Select
            Return result
        End Function

        ''' <summary>
        ''' Writes the document's final state into docFieldsOut. It returns the saved documents, or
        ''' Nothing when the archive save was skipped. When given, attachments must contain at least
        ''' one entry, and entry 0 stands for the main document.
        ''' </summary>
        Friend Function Save(Datasource As DMSDocumentDataSourceBase, docfieldsIn As DMSDocumentFields, saveFormat As EAkteDocumentType, scanFormat As ScanSaveFormat, attachments As List(Of DMSDocument.Attachment), sendToWebAkte As Boolean, docFieldsOut As DMSDocumentFields, WebAkteKurzbrief As String) As IEnumerable(Of DMSDocumentFields)
            If clsDebug().RADebugFlag(XPtraceSysDebug.acthouse2) Then
                EA_DeBug("Save", "DMSDocumentSaveDialogArchive")
            End If
            Try
                Dim index As Integer = 1
                Dim savedDocuments As New List(Of DMSDocumentFields)
                ' Records an independent copy of each document that the save reports as added, and
                ' forwards the event to this object's subscribers.
                Dim documentAddedHandler As EventHandler(Of DMSDocumentEventArgs) = Sub(sender As Object, e As DMSDocumentEventArgs)
                                                                                        RaiseEvent DMSDocumentAdded(Me, e)
                                                                                        savedDocuments.Add(New DMSDocumentFields(e.Document))
                                                                                    End Sub
                Using doc As New DMSDocument(Datasource, docfieldsIn)
                    doc.SaveFormatEAkte = saveFormat
                    ' For WebAkte text sources, an empty short letter is replaced by three spaces
                    ' so that it counts as non-empty in the check below.
                    If String.IsNullOrEmpty(WebAkteKurzbrief) AndAlso doc.Quelle = DMSDocument.EnumQuelle.WebAkteText Then
                        WebAkteKurzbrief = "   "
                    End If
                    ' The archive save is skipped only when the file name is empty and a short
                    ' letter exists. For example, a WebAkteText source with no file name and "   "
                    ' as the letter goes straight to the WebAkte send.
                    If Not (String.IsNullOrEmpty(docfieldsIn.Dateiname) And Not String.IsNullOrEmpty(WebAkteKurzbrief)) Then
                        ' A deselected entry 0 means that only the attachments are stored. A
                        ' leading Nothing is then added in place of the main document, followed by
                        ' the saved attachments.
                        If attachments IsNot Nothing AndAlso Not attachments(0).Selected Then
                            savedDocuments.Add(Nothing)
                            Dim attachmentDocuments As DMSDocumentList = SaveSelectedAttachmentOnly(Datasource, docfieldsIn, saveFormat, attachments)
                            If attachmentDocuments IsNot Nothing AndAlso attachmentDocuments.Count > 0 Then
                                savedDocuments.AddRange(attachmentDocuments)
                            End If
                        Else
                            Dim convertedFile As String
                            If attachments IsNot Nothing Then
                                ' Starts at 1 because entry 0 is the main document itself, which
                                ' is saved by doc.Save below.
                                For index = 1 To attachments.Count - 1
                                    Dim attachment As DMSDocument.Attachment = attachments(index)
                                    If attachment.Selected Then
                                        doc.AddAttachment(attachment)
                                    End If
                                Next
                            End If
                            ' Attached only for the duration of doc.Save, so only documents added
                            ' by this save are collected.
                            AddHandler doc.DMSDocumentAdded, documentAddedHandler
                            convertedFile = Nothing
                            ' Files already in the archive and the Original format skip
                            ' conversion. If the conversion returns Nothing, the original file
                            ' name is kept.
                            If Not doc.IstImArchiv(doc.Dateiname) AndAlso scanFormat <> ScanSaveFormat.Original Then
                                convertedFile = ConvertFile(doc.Dateiname, scanFormat)
                                If Not String.IsNullOrEmpty(convertedFile) Then
                                    doc.Dateiname = convertedFile
                                End If
                            End If
                            doc.Save()
                            ' Rebuilds the list as the main document followed by collected items
                            ' whose ParentRecordGuid equals its RecordGuid, dropping Nothing and
                            ' unrelated documents. For example, collected [a(child), b(other)]
                            ' becomes [doc, a].
                            savedDocuments = New List(Of DMSDocumentFields)(Enumerable.Repeat(Of DMSDocumentFields)(doc, 1).Concat(savedDocuments.Where(Function(item As DMSDocumentFields) item IsNot Nothing AndAlso item.ParentRecordGuid = doc.RecordGuid)))
                            RemoveHandler doc.DMSDocumentAdded, documentAddedHandler
                            ' The converted file is a temporary copy, so it is removed after the
                            ' save.
                            If Not String.IsNullOrEmpty(convertedFile) Then
                                KillFileSilentlyEvenOnProcessEnd(convertedFile)
                            End If
                        End If
                    End If
                    ' The subject is the comment when one exists, otherwise the short file
                    ' designation of the Akte.
                    If sendToWebAkte Then
                        EA_DeBug("Jetzt wird in die WebAkte gespeichert")
                        Using webAkteDoc As New WebAkteDocument(Datasource)
                            With webAkteDoc
                                If String.IsNullOrEmpty(doc.Bemerkung) Then
                                    .Subject = doc.Akte.AktenBezeichnungKurz
                                Else
                                    .Subject = doc.Bemerkung
                                End If
                                .AssociatedDMSDocument = doc
                                .CreateArchivCopy = CreateArchivCopyWhenSendingToWebAkte
                                .ManagerMode = WebAkte.EnumManagerMode.WebAkte
                                ' Text sources send the short letter without a dialog; all other
                                ' sources show the send dialog and pass the saved documents. In
                                ' the attachment-only path, that list starts with the Nothing
                                ' placeholder.
                                If doc.Quelle = DMSDocument.EnumQuelle.WebAkteText Then
                                    .ShowSaveDialog = False
                                    .MessageText = WebAkteKurzbrief
                                    .Send()
                                Else
                                    .ShowSaveDialog = True
                                    .Send(savedDocuments)
                                End If
                            End With
                        End Using
                    End If
                    ' Runs on both paths, including when the archive save was skipped, so the
                    ' caller always gets the document's final fields.
                    docFieldsOut.Copy(doc)
                End Using
                ' The list is empty only when the archive save was skipped, because both save
                ' paths add at least one entry.
                If savedDocuments.Count = 0 Then
                    Return Nothing
                End If
                Return savedDocuments
            Catch ex As Exception
                ErrorMessageWithMessagebox(ex)
                ' The error is shown to the user and then rethrown, so callers see it as well.
                Throw ex
            Finally
                If clsDebug().RADebugFlag(XPtraceSysDebug.acthouse3) Then
                    EA_DeBug("Save")
                End If
            End Try
        End Function

        ''' <summary>
        ''' Always returns a list, which is empty when attachments is Nothing or has at most one
        ''' entry. Entry 0 is skipped because it stands for the main document.
        ''' </summary>
        Private Function SaveSelectedAttachmentOnly(Datasource As DMSDocumentDataSourceBase, docFieldsIn As DMSDocumentFields, saveFormat As EAkteDocumentType, attachments As List(Of DMSDocument.Attachment)) As DMSDocumentList
            Dim result As DMSDocumentList
            Dim documents As New DMSDocumentList(Datasource)
            If attachments Is Nothing OrElse attachments.Count <= 1 Then
                result = documents
            Else
                ' One DMSDocument is reused; Copy replaces its fields before each save.
                Using doc As New DMSDocument(Datasource)
                    For index As Integer = 1 To attachments.Count - 1
                        If attachments(index).Selected Then
                            Try
                                If attachments(index).DMSDocFields IsNot Nothing Then
                                    ' An attachment that already has fields is saved as is, and
                                    ' the saved state is copied back into the attachment's own
                                    ' fields.
                                    doc.Copy(attachments(index).DMSDocFields)
                                    doc.Save()
                                    attachments(index).DMSDocFields.Copy(doc)
                                    documents.Add(attachments(index).DMSDocFields)
                                Else
                                    ' An attachment without fields inherits the main document's
                                    ' fields, with its own file name and comment. RecordID is
                                    ' reset to 0 so the saved record does not carry the main
                                    ' document's id, and the new fields are stored on the
                                    ' attachment.
                                    doc.Copy(docFieldsIn)
                                    doc.RecordID = 0
                                    doc.SaveFormatEAkte = saveFormat
                                    doc.Dateiname = attachments(index).FileName
                                    doc.Bemerkung = attachments(index).Bemerkung
                                    doc.Save()
                                    attachments(index).DMSDocFields = New DMSDocumentFields(doc)
                                    documents.Add(attachments(index).DMSDocFields)
                                End If
                            Catch ex As Exception
                                ' A failed attachment is reported, and the loop continues with the
                                ' next one.
                                ErrorMessageWithMessagebox(ex)
                            End Try
                        End If
                    Next
                    result = documents
                End Using
            End If
            Return result
        End Function

        ''' <summary>
        ''' Backing field for RABoxExportOption; it is only set through the property, which enforces
        ''' the availability check.
        ''' </summary>
        Private _bRABoxExportOption As Boolean = False

        <Obsolete>
        <EditorBrowsable(EditorBrowsableState.Never)>
        <Browsable(False)>
        Public Property RABoxExportOption As Boolean
            Get
                Return _bRABoxExportOption
            End Get
            Set(value As Boolean)
                ' The option can be true only while RABox is available for the pool; otherwise any
                ' assignment stores False.
                If IsRABoxAvailableForPool() Then
                    _bRABoxExportOption = value
                Else
                    _bRABoxExportOption = False
                End If
            End Set
        End Property


        ''' <summary>
        ''' Prüft ob die Rabox für den aktuellen Pool verfügbar ist.
        ''' </summary>
        <Obsolete>
        <EditorBrowsable(EditorBrowsableState.Never)>
        <Browsable(False)>
        Public Function IsRABoxAvailableForPool() As Boolean
            ' ist RABox verfügbar?
            Return If(RARuntime.Instance.RAPlatz.sDatPath.Equals(RARuntime.Instance.RAPlatz.sPoolPath, StringComparison.CurrentCultureIgnoreCase),
                      True,
                      RARuntime.Instance.RADat(RAFileNrTypes.EA_RAZugriff_Messages).Contains("rabx"))
        End Function

        <Obsolete>
        <EditorBrowsable(EditorBrowsableState.Never)>
        <Browsable(False)>
        Public Property RABoxFileType As Long = 0

        <Obsolete>
        <EditorBrowsable(EditorBrowsableState.Never)>
        <Browsable(False)>
        Public Property RABoxExportAsPDF As Boolean = True

        <Obsolete>
        <EditorBrowsable(EditorBrowsableState.Never)>
        <Browsable(False)>
        Public Property RABoxExportDaten As Object

        ''' <summary>
        ''' Stored as is; nothing in this class reads it.
        ''' </summary>
        <Description("Liefert den Wert für die Checkbox zum löschen des Originaldokuments oder legt diesen fest. Der Dialog verarbeitet den Wert nicht sondern reicht ihn an den Aufrufer weiter, der das Originaldokument dann löschen muss.")>
        Public Property DeleteDocumentIsChecked As Boolean

        Public Property DeleteDocumentEnabled As Boolean

        Public Property AbsenderEmpfaengerCollection As IEnumerable(Of TextIDPair)

        Public Property SelectAllAttachments As Boolean = True

        Public Property DefaultAbsenderEmpfaengerID As Integer

        ''' <summary>
        ''' Read by Save as the CreateArchivCopy setting of the WebAkte document.
        ''' </summary>
        Public Property CreateArchivCopyWhenSendingToWebAkte As Boolean = False

        Public Property PrinterName As String

        Public Property PrinterPaperSourceName As String

        Public Property PrintAttachments As Boolean = False

        Public Property SelectSendToOMKIfPossible As Boolean = False

        Friend Property MetaDatenDialogOption As DMSDocumentMetaDatenDialog = Nothing

    End Class
End Namespace

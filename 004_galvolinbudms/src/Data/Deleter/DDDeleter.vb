' Base for deleters that archive a document's file and then clear leftover files. Delete archives
' only when the file exists and is not yet in the archive, optionally after asking the user, and
' always ends with DeleteUnwantedFiles. Subclasses queue candidates with AddUnwantedFiles,
' typically from an overridden Archive. The cleanup skips excluded names and any file another
' record still uses, and OnDeleteMoveToTrash chooses between the trash and real deletion.
Imports galvolin.common.ramain

Namespace Data.Deleter
Partial Friend MustInherit Class DDDeleter
    Inherits DMSDocumentDeleter

    Private Shared _tracer As New clsTraceNet("DDDeleter")

    ''' <summary>
    ''' Extensions substituted by AddUnwantedFiles when it expands an archived name into its
    ''' possible sibling files.
    ''' </summary>
    Protected Property UnwantedExtensions As IEnumerable(Of String) = {".ctf", ".rtf", ".doc", ".docx", ".odt", ".pdf", ".tif", ".tiff"}

    ''' <summary>
    ''' Candidate names filled by AddUnwantedFiles and consumed by DeleteUnwantedFiles; being a
    ''' HashSet, a name queued twice is processed once.
    ''' </summary>
    Protected filesToMoveToTrash As New HashSet(Of String)

    Public Overrides Sub Delete(doc As DMSDocument)
        'Delete the physical file of the document itself (to trash if necessary)
        'Archive the files belonging to the document

        Dim sPath As String, sFileName As String, sExt As String
        sPath = doc.DataSource.GetFilePath(doc.Dateiname, , True)
        sFileName = doc.Dateiname
        sExt = RAFileHelper.GetFileExtensionLCase(doc.Dateiname)

        ' A file that is already archived or missing skips Archive, so subclasses that queue files
        ' there queue nothing, but the cleanup below still runs.
        If doc.DataSource.IstImArchiv(doc.Dateiname) = False AndAlso doc.DataSource.FileExists(sPath) Then

            Dim bDo As Boolean = True
            If Me.AskBefore = True Then
                ' The default button is No, so pressing Enter declines archiving.
                bDo = MessageBox.Show($"Soll die Datei '{sPath}' archiviert werden?", "Druckdateien archivieren", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.Yes
            End If

            If bDo = True Then
                Archive(doc)
            End If
        End If

        DeleteUnwantedFiles(doc)
    End Sub

    Protected Overridable Sub DeleteUnwantedFiles(doc As DMSDocument, except As IEnumerable(Of String))
        Dim allFilesToMoveToTrash As IEnumerable(Of String)
        ' Nothing or an empty list means nothing is excluded.
        If except Is Nothing OrElse except.Count = 0 Then
            allFilesToMoveToTrash = filesToMoveToTrash
        Else
            allFilesToMoveToTrash = filesToMoveToTrash.Except(except)
        End If

        'Delete the specified files
        Dim deletedRecordsToTrash As Boolean = False
        For Each sFileToRemove As String In allFilesToMoveToTrash
            ' A file still referenced by another record is left in place.
            If AnyOtherDMSDocumentSharesFile(doc, sFileToRemove) = False Then
                If OnDeleteMoveToTrash Then
                    'move to trash
                    If Not deletedRecordsToTrash Then
                        deletedRecordsToTrash = True
                        doc.moveAttrFilesToTrash()
                    End If
                    doc.DataSource.MoveToTrash(doc, sFileToRemove)
                Else
                    'delete
                    If Not deletedRecordsToTrash Then
                        deletedRecordsToTrash = True
                        doc.deleteAllAttributeFiles()
                    End If
                    doc.DataSource.DeleteFile(sFileToRemove)
                End If
            End If
        Next
    End Sub

    Protected Overridable Sub DeleteUnwantedFiles(doc As DMSDocument)
        ' Excludes the document's own file and print file, so only their siblings are removed.
        DeleteUnwantedFiles(doc, {doc.Dateiname, doc.DateinameDruck})
    End Sub

    Protected Sub AddUnwantedFiles(ds As DataSources.DMSDocumentDataSourceBase, archFile As String, bTakeItAsItIs As Boolean)
        ' The exact name is queued as it is. Otherwise the name returned by RAStripExtension gets
        ' each of the eight unwanted extensions: a base of 'x\brief' queues 'x\brief.ctf' through
        ' 'x\brief.tiff', whether or not those files exist.
        If bTakeItAsItIs Then
            filesToMoveToTrash.Add(archFile)
        Else
            Dim sFileBaseWithoutExt As String = archFile.RAStripExtension()
            For Each ext As String In UnwantedExtensions
                Dim file As String = sFileBaseWithoutExt + ext
                filesToMoveToTrash.Add(file)
            Next
        End If
    End Sub

    Protected Function AnyOtherDMSDocumentSharesFile(doc As DMSDocument, file As String) As Boolean
        ' An empty name counts as not shared.
        If String.IsNullOrEmpty(file) Then
            Return False
        End If

        Using result As DMSDocumentList = New DMSDocumentList(doc.DataSource)
            ' Matching records include the document itself, so only a different RecordID counts as
            ' sharing.
            Dim count As Integer = result.QueryDocuments(file)
            If count > 0 Then
                For Each d As DMSDocumentFields In result
                    If d.RecordID <> doc.RecordID Then
                        Return True
                    End If
                Next
            End If
            Return False
        End Using
    End Function

    Protected Overridable Sub Archive(doc As DMSDocument)
        Tracer.funcIn()
        doc.SaveAsArchive()
        Tracer.funcOut()
    End Sub

End Class
End Namespace

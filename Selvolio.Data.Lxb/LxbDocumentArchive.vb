' Selvolio.Data.Lxb (no part holds it): an LXB archive is a zip file with the documents and an
' archive.xml naming the reference number and each document's type, file date and description.
Imports System.IO
Imports System.IO.Compression

Public Enum LxbDocumentType
    Archivable
End Enum

Public Class LxbDocument
    Friend ReadOnly DocumentType As LxbDocumentType
    Friend ReadOnly File As FileInfo

    Public Sub New(documentType As LxbDocumentType, file As FileInfo)
        Me.DocumentType = documentType
        Me.File = file
    End Sub

    Public Property FileDate As DateTime
    Public Property Description As String = String.Empty
End Class

Public Class LxbDocumentArchive
    Public Property ReferenceNumber As String = String.Empty
    Public ReadOnly Property Documents As New List(Of LxbDocument)
    ''' <summary>The archive file, set by Save.</summary>
    Public ReadOnly Property Source As FileInfo

    ''' <summary>Writes the archive to path; an existing file is replaced only with overwrite.</summary>
    Public Sub Save(path As String, overwrite As Boolean)
        If IO.File.Exists(path) Then
            If Not overwrite Then Throw New IOException($"Die Datei {path} existiert bereits.")
            IO.File.Delete(path)
        End If

        Dim manifest As New XElement("LxbArchive", New XAttribute("ReferenceNumber", ReferenceNumber))
        Using zip = ZipFile.Open(path, ZipArchiveMode.Create)
            For i = 0 To Documents.Count - 1
                Dim doc = Documents(i)
                ' The index keeps two documents of the same name apart.
                Dim entryName = $"{i + 1:000}_{doc.File.Name}"
                Using target = zip.CreateEntry(entryName).Open(), source = doc.File.OpenRead()
                    source.CopyTo(target)
                End Using
                manifest.Add(New XElement("Document",
                                          New XAttribute("Entry", entryName),
                                          New XAttribute("Type", doc.DocumentType.ToString()),
                                          New XAttribute("FileDate", doc.FileDate.ToString("o")),
                                          New XAttribute("Description", doc.Description)))
            Next
            Using writer = New StreamWriter(zip.CreateEntry("archive.xml").Open())
                writer.Write(New XDocument(manifest).ToString())
            End Using
        End Using

        _Source = New FileInfo(path)
    End Sub
End Class

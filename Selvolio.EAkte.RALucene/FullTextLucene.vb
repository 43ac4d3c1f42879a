' Selvolio.EAkte.RALucene (no part holds it): the DMS's full-text index, one Lucene document per archive file.
Imports System.ComponentModel
Imports System.IO
Imports galvolin.bu.dms.Data.Fulltext
Imports Lucene.Net.Analysis.Standard
Imports Lucene.Net.Documents
Imports Lucene.Net.Index
Imports Lucene.Net.Search
Imports Lucene.Net.Store
Imports Lucene.Net.Util

''' <summary>
''' Keeps each file's text under its path (compared without case, as the archive's paths are) with
''' the file's last change, in a Lucene index in DataPath. A search text's words must all occur;
''' "*" and "?" work as wildcards.
''' </summary>
Public Class FullTextLucene
    Implements IFullTextEngine

    ''' <summary>
    ''' The four field names of each index entry. "key" holds the lowercased path as one untokenized
    ''' term, and adding, replacing, finding and deleting an entry all go by it. "path" keeps the
    ''' path as it was given and is what searches return. "text" is analyzed for search and also
    ''' stored for QueryFulltext. "changed" stores the file's last change in ticks for IsUpToDate.
    ''' </summary>
    Private Const FieldPath As String = "path"
    Private Const FieldKey As String = "key"
    Private Const FieldText As String = "text"
    Private Const FieldChanged As String = "changed"
    ''' <summary>
    ''' A search returns at most this many hits, taken in Lucene's score order. Any hits beyond it
    ''' are dropped.
    ''' </summary>
    Private Const MaxHits As Integer = 100000
    ''' <summary>
    ''' The analyzer and the writer configuration both use this one Lucene version.
    ''' </summary>
    Private Shared ReadOnly Version As LuceneVersion = LuceneVersion.LUCENE_48

    ''' <summary>
    ''' Open sets both fields together and Close clears both. Every method that reads or writes
    ''' calls Open first, so the index reopens by itself after CheckIndex, createBackup or
    ''' removeFullTextDB has closed it.
    ''' </summary>
    Private _directory As FSDirectory
    Private _writer As IndexWriter

    Public Property CommandTimeout As Integer Implements IFullTextEngine.CommandTimeout
    Public Property DataPath As String Implements IFullTextEngine.DataPath

    Public Event CancelLongOperation As CancelEventHandler Implements IFullTextEngine.CancelLongOperation

    ''' <summary>
    ''' Nothing becomes the empty key. Lowercasing makes "\\Akte\Brief.DOC" and "\\akte\brief.doc"
    ''' one entry, so adding the second replaces the first.
    ''' </summary>
    Private Shared Function KeyOf(sPath As String) As String
        Return If(sPath, String.Empty).ToLowerInvariant()
    End Function

    ''' <summary>
    ''' Returns at once while a writer is open. CreateDirectory does nothing when the folder exists.
    ''' CREATE_OR_APPEND keeps an existing index and starts an empty one otherwise. Lucene errors
    ''' are thrown, so the method never returns False.
    ''' </summary>
    Public Function Open() As Boolean Implements IFullTextEngine.Open
        If _writer IsNot Nothing Then Return True
        IO.Directory.CreateDirectory(DataPath)
        _directory = FSDirectory.Open(New DirectoryInfo(DataPath))
        Dim config As New IndexWriterConfig(Version, New StandardAnalyzer(Version)) With {.OpenMode = OpenMode.CREATE_OR_APPEND}
        _writer = New IndexWriter(_directory, config)
        Return True
    End Function

    ''' <summary>
    ''' Disposes the writer before the directory it writes to. It resets both fields, so calling
    ''' Close twice is harmless.
    ''' </summary>
    Public Sub Close() Implements IFullTextEngine.Close
        If _writer IsNot Nothing Then
            _writer.Dispose()
            _writer = Nothing
        End If
        If _directory IsNot Nothing Then
            _directory.Dispose()
            _directory = Nothing
        End If
    End Sub

    ''' <summary>
    ''' UpdateDocument deletes every entry with the same key and then adds the new one, which keeps
    ''' one entry per path. The commit after each call makes the change durable before the method
    ''' returns. Text that is Nothing is stored as empty. Failures throw, so the result is always
    ''' Success.
    ''' </summary>
    Public Function AddDocument(sPath As String, sTextContent As String, lastChangeDate As Date) As FullTextResult Implements IFullTextEngine.AddDocument
        Open()
        Dim doc As New Document From {
            New StringField(FieldKey, KeyOf(sPath), Field.Store.YES),
            New StoredField(FieldPath, sPath),
            New TextField(FieldText, If(sTextContent, String.Empty), Field.Store.YES),
            New Int64Field(FieldChanged, lastChangeDate.Ticks, Field.Store.YES)}
        _writer.UpdateDocument(New Term(FieldKey, KeyOf(sPath)), doc)
        _writer.Commit()
        Return FullTextResult.Success
    End Function

    ''' <summary>
    ''' A path that is not in the index deletes nothing and is no error.
    ''' </summary>
    Public Sub DeleteDocument(sPath As String) Implements IFullTextEngine.DeleteDocument
        Open()
        _writer.DeleteDocuments(New Term(FieldKey, KeyOf(sPath)))
        _writer.Commit()
    End Sub

    ''' <summary>
    ''' The reader is opened from the writer with deletes applied, so it sees every update and
    ''' delete this instance made. pick runs while the reader is open, so it must copy out every
    ''' value it needs.
    ''' </summary>
    Private Function Search(Of T)(query As Query, pick As Func(Of Document, T)) As List(Of T)
        Open()
        Dim result As New List(Of T)
        Using reader = DirectoryReader.Open(_writer, True)
            Dim searcher As New IndexSearcher(reader)
            For Each hit In searcher.Search(query, MaxHits).ScoreDocs
                result.Add(pick(searcher.Doc(hit.Doc)))
            Next
        End Using
        Return result
    End Function

    ''' <summary>
    ''' Because keys are unique, at most one hit is expected. Nothing means the path is not indexed.
    ''' </summary>
    Private Function Find(sPath As String) As Document
        Return Search(New TermQuery(New Term(FieldKey, KeyOf(sPath))), Function(d) d).FirstOrDefault()
    End Function

    ''' <summary>
    ''' An unknown path and an entry whose text is empty both give the empty string.
    ''' </summary>
    Public Function QueryFulltext(sPath As String) As String Implements IFullTextEngine.QueryFulltext
        Dim doc = Find(sPath)
        Return If(doc?.Get(FieldText), String.Empty)
    End Function

    ''' <summary>All words of the text (split at blanks) must occur.</summary>
    Private Shared Function AllOf(words As IEnumerable(Of String)) As BooleanQuery
        ' Each string is lowercased and split at blanks, tabs and line breaks, and each part
        ' becomes a MUST clause. Parts with * or ? become wildcard queries; the rest must match a
        ' term exactly. The parts do not go through the analyzer, so "Miet* Vertrag" gives MUST
        ' "miet*" and MUST "vertrag", while "vertrag," keeps its comma. Empty or Nothing input
        ' gives no clauses.
        Dim query As New BooleanQuery()
        For Each word In words
            For Each part In If(word, String.Empty).ToLowerInvariant().Split(New Char() {" "c, ChrW(9), ChrW(10), ChrW(13)}, StringSplitOptions.RemoveEmptyEntries)
                Dim term As New Term(FieldText, part)
                query.Add(If(part.IndexOfAny(New Char() {"*"c, "?"c}) >= 0, CType(New WildcardQuery(term), Query), New TermQuery(term)), Occur.MUST)
            Next
        Next
        Return query
    End Function

    Public Function QueryDocuments(searchtext As String) As IEnumerable(Of String) Implements IFullTextEngine.QueryDocuments
        Dim query = AllOf({searchtext})
        ' A text with no words returns an empty list and does not search the index.
        If query.Clauses.Count = 0 Then Return New List(Of String)
        Return Search(query, Function(d) d.Get(FieldPath))
    End Function

    ''' <summary>
    ''' Each inner list is ANDed by AllOf, and the lists are joined as SHOULD clauses. With only
    ''' SHOULD clauses at least one must match, so {{"miete","kündigung"},{"räumung"}} finds files
    ''' containing both of the first two words, or containing the third. Inner lists that give no
    ''' words are skipped.
    ''' </summary>
    Public Function QueryDocuments(orListOfAndListOfSearchText As IEnumerable(Of IEnumerable(Of String))) As IEnumerable(Of String) Implements IFullTextEngine.QueryDocuments
        Dim query As New BooleanQuery()
        For Each andList In orListOfAndListOfSearchText
            Dim part = AllOf(andList)
            If part.Clauses.Count > 0 Then query.Add(part, Occur.SHOULD)
        Next
        If query.Clauses.Count = 0 Then Return New List(Of String)
        Return Search(query, Function(d) d.Get(FieldPath))
    End Function

    Public Function Identifier() As String Implements IFullTextEngine.Identifier
        Return "Lucene"
    End Function

    ''' <summary>Whether the index holds the file with this change date or a later one.</summary>
    Public Function IsUpToDate(filename As String, lastChangeDate As Date) As Boolean Implements IFullTextEngine.IsUpToDate
        ' An unindexed file counts as not up to date. If the entry was stored at 10:00, a file
        ' changed at 09:59 gives True and one changed at 10:01 gives False.
        Dim doc = Find(filename)
        Return doc IsNot Nothing AndAlso doc.GetField(FieldChanged).GetInt64Value().GetValueOrDefault() >= lastChangeDate.Ticks
    End Function

    ''' <summary>Checks the index files; False when Lucene finds them damaged.</summary>
    Public Function CheckIndex() As Boolean Implements IFullTextEngine.CheckIndex
        ' Any handler can cancel before the check starts; a cancelled check returns False, as a
        ' damaged index does. Close releases the writer and its folder, and the check then opens a
        ' directory of its own.
        Dim args As New CancelEventArgs()
        RaiseEvent CancelLongOperation(Me, args)
        If args.Cancel Then Return False
        Close()
        Using dir = FSDirectory.Open(New DirectoryInfo(DataPath))
            Return New Lucene.Net.Index.CheckIndex(dir).DoCheckIndex().Clean
        End Using
    End Function

    ''' <summary>Copies the index files into sBackupDir.</summary>
    Public Function createBackup(sBackupDir As String) As Boolean Implements IFullTextEngine.createBackup
        ' Closing first means only committed files are on disk and nothing writes to them during
        ' the copy. Only top-level files are copied, and files of the same name in sBackupDir are
        ' overwritten. The result is False only when DataPath is missing.
        Close()
        If Not IO.Directory.Exists(DataPath) Then Return False
        IO.Directory.CreateDirectory(sBackupDir)
        For Each file In IO.Directory.GetFiles(DataPath)
            IO.File.Copy(file, Path.Combine(sBackupDir, Path.GetFileName(file)), True)
        Next
        Return True
    End Function

    ''' <summary>Deletes the index; with bInclPath also its folder.</summary>
    Public Function removeFullTextDB(bInclPath As Boolean) As Boolean Implements IFullTextEngine.removeFullTextDB
        ' Without bInclPath only the top-level files go; the folder and its subfolders stay. The
        ' result is True even when DataPath does not exist.
        Close()
        If IO.Directory.Exists(DataPath) Then
            If bInclPath Then
                IO.Directory.Delete(DataPath, True)
            Else
                For Each file In IO.Directory.GetFiles(DataPath)
                    IO.File.Delete(file)
                Next
            End If
        End If
        Return True
    End Function

    Public Function Clone() As Object Implements ICloneable.Clone
        ' Only the settings are copied, not the open writer. The clone opens its own writer on
        ' first use, and Lucene's write lock lets only one writer at a time use the same DataPath.
        Return New FullTextLucene With {.DataPath = DataPath, .CommandTimeout = CommandTimeout}
    End Function
End Class

' Merges a list of PDF files into one output PDF, rebuilding one combined bookmark outline and
' reporting progress as it goes. Merge first calls AddAllPages, which opens each existing file as
' an ExistingPDFDocument, appends its pages to one new in-memory PDFDoc in list order, and keeps a
' plain tree copy of the file's outline in a nested Bookmark object. A second pass walks the kept
' documents in the same order, tracking the page where each one starts in the merged file, and
' writes a title bookmark plus the copied outline. Failures on single files are logged and that
' file is skipped, so the merge does not stop.
Imports pdftron.PDF
Imports System.Drawing
Imports galvolin.common.contracts.Exceptions
Imports galvolin.common.out.Logging
Imports galvolin.common.out.FileConversionTypes
Imports galvolin.common.ramain
Imports galvolin.common.contracts

Namespace PDFTronLib
    ''' <summary>
    ''' Holds the caller's merge options; Documents drives Merge, and the option properties are also
    ''' exposed as IFileConversionPDFOptions, so the instance itself is handed to the save call.
    ''' </summary>
    Friend Class PDFDocumentsMerge
        Implements IPDFDocumentsMerge
        Implements IFileConversionPDFOptions
        ''' <summary>
        ''' In-memory tree copy of a PDF outline holding only title, 1-based source page and ARGB
        ''' colour, so the outline can be written into the merged document after the source file is
        ''' disposed. The root object built from a document has no Text of its own; its Children are
        ''' the document's top-level bookmarks.
        ''' </summary>
        Private Class Bookmark
            Public Property Text As String

            ''' <summary>
            ''' 0 means no colour has been read or assigned; a colour read from a bookmark always
            ''' has alpha 255 and so is never 0, which the fallback in InsertBookmarks relies on.
            ''' </summary>
            Public Property BookmarkColorInt As Integer

            Public Property PageNumber As Integer

            ''' <summary>
            ''' Nothing rather than an empty list when no child was kept, so callers test for
            ''' Nothing.
            ''' </summary>
            Public Property Children As LinkedList(Of Bookmark)

            ''' <summary>
            ''' Empty snapshot used when existing bookmarks are not included: no Text and no
            ''' Children, so only a title bookmark can be written from it.
            ''' </summary>
            Public Sub New()

            End Sub

            Public Sub New(pdfDoc As PDFDoc)
                GetBookmarks(pdfDoc)
            End Sub

            ''' <summary>
            ''' Builds one node from bmItem and, recursively, the whole subtree below it.
            ''' </summary>
            Private Sub New(pdfDoc As PDFDoc, bmItem As pdftron.PDF.Bookmark)
                GetBookmarkInfo(pdfDoc, bmItem)

                If (bmItem?.HasChildren()).GetValueOrDefault(False) Then
                    GetBookmarks(pdfDoc, bmItem.GetFirstChild())
                End If
            End Sub

            ''' <summary>
            ''' Text is taken whenever the bookmark is valid, but PageNumber and colour only when
            ''' action, destination and page all resolve; otherwise they stay 0.
            ''' </summary>
            Private Sub GetBookmarkInfo(pdfDoc As PDFDoc, bmItem As pdftron.PDF.Bookmark)
                If (bmItem?.IsValid()).GetValueOrDefault Then
                    Text = bmItem.GetTitle()
                    Dim bmAction As pdftron.PDF.Action = bmItem.GetAction

                    If (bmAction?.IsValid()).GetValueOrDefault Then
                        Dim bmDest As Destination = bmAction.GetDest
                        If (bmDest?.IsValid()).GetValueOrDefault Then
                            Dim bmPage As Page = bmDest.GetPage
                            If (bmPage?.IsValid()).GetValueOrDefault Then
                                PageNumber = bmPage.GetIndex
                                Dim r As Double = 0.0
                                Dim g As Double = 0.0
                                Dim bl As Double = 0.0
                                bmItem.GetColor(r, g, bl)
                                ' PDF colour components range from 0 to 1; scaling gives 0 to 255,
                                ' e.g. 0.5 becomes CInt(127.5) = 128, and FromArgb with three
                                ' values sets alpha to 255.
                                Dim c As Color = Color.FromArgb(CInt(r * 255), CInt(g * 255), CInt(bl * 255))
                                BookmarkColorInt = c.ToArgb
                            End If
                        End If
                    End If
                End If
            End Sub

            ''' <summary>
            ''' Reads the document's top-level bookmarks into Children; without a valid first
            ''' bookmark Children stays Nothing.
            ''' </summary>
            Public Sub GetBookmarks(pdfDoc As PDFDoc)
                Dim firstBookmark As pdftron.PDF.Bookmark = pdfDoc.GetFirstBookmark
                If (firstBookmark?.IsValid()).GetValueOrDefault Then
                    GetBookmarks(pdfDoc, firstBookmark)
                End If
            End Sub

            ''' <summary>
            ''' Collects bmItem and each following sibling reached through GetNext as child nodes,
            ''' each built with its own subtree.
            ''' </summary>
            Private Sub GetBookmarks(pdfDoc As PDFDoc, bmItem As pdftron.PDF.Bookmark)
                If (bmItem?.IsValid).GetValueOrDefault Then
                    Children = New LinkedList(Of Bookmark)
                    Dim i As New Bookmark(pdfDoc, bmItem)

                    ' The first sibling is kept only when it has a title, while later siblings are
                    ' also kept when they have children but no title.
                    If Not String.IsNullOrEmpty(i.Text) Then
                        Children.AddLast(i)
                    End If

                    Dim NextBookmark As pdftron.PDF.Bookmark = bmItem
                    Do
                        Dim currentBookmark As pdftron.PDF.Bookmark = NextBookmark.GetNext
                        ' Stops at the first sibling that is not valid.
                        If Not currentBookmark?.IsValid Then Exit Do
                        i = New Bookmark(pdfDoc, currentBookmark)
                        If i.Children IsNot Nothing _
                            Or Not String.IsNullOrEmpty(i.Text) Then
                            Children.AddLast(i)
                        End If
                        NextBookmark = currentBookmark
                    Loop

                    If Children.Count = 0 Then Children = Nothing
                End If
            End Sub

            ''' <summary>
            ''' Creates one collapsed bookmark pointing at the top of the given page, coloured from
            ''' an ARGB integer; when the page number does not give a valid page, nothing is added
            ''' and Nothing is returned.
            ''' </summary>
            Public Shared Function InsertBookmark(
                 pdfDoc As PDFDoc,
                 parentBookmark As pdftron.PDF.Bookmark,
                 Bookmark_title As String,
                 Bookmark_page As Integer,
                Optional Bookmark_Color As Integer = 0) As pdftron.PDF.Bookmark

                Dim page = pdfDoc.GetPage(Bookmark_page)

                If (page?.IsValid).GetValueOrDefault Then
                    Dim bookmarkColor As Color = Color.FromArgb(Bookmark_Color)

                    Dim hotKeyBookmark As pdftron.PDF.Bookmark = pdftron.PDF.Bookmark.Create(pdfDoc, Bookmark_title)
                    ' Left 0, top at the page height (the top edge in PDF coordinates), and zoom
                    ' 0, which in PDF keeps the viewer's current zoom.
                    Dim dest = Destination.CreateXYZ(page, 0, page.GetPageHeight(), 0)
                    hotKeyBookmark.SetAction(pdftron.PDF.Action.CreateGoto(dest))

                    ' Without a parent the bookmark becomes a top-level entry of the outline.
                    If parentBookmark Is Nothing Then
                        pdfDoc.AddRootBookmark(hotKeyBookmark)
                    Else
                        parentBookmark.AddChild(hotKeyBookmark)
                    End If

                    hotKeyBookmark.SetOpen(False)
                    ' Converts each 0 to 255 channel back to the 0 to 1 range PDF colours use;
                    ' alpha is dropped.
                    hotKeyBookmark.SetColor(CDbl(bookmarkColor.R) / 255, CDbl(bookmarkColor.G) / 255, CDbl(bookmarkColor.B) / 255)
                    Return hotKeyBookmark
                End If

                Return Nothing
            End Function

            ''' <summary>
            ''' Writes this node as a bookmark, then its children below it, and returns the bookmark
            ''' that stands as the top of this subtree.
            ''' </summary>
            Public Function InsertBookmarks(
                 pdfDoc As PDFDoc,
                 parentBookmark As pdftron.PDF.Bookmark,
                 startPage As Integer,
                 relativeBookmarkPage As Integer,
                 bookmarkTitle As String,
                 bmColor As Integer) As pdftron.PDF.Bookmark

                Try
                    Dim bm = parentBookmark
                    If Not String.IsNullOrEmpty(bookmarkTitle) Then
                        ' Colour fallback works both ways: a missing caller colour takes the
                        ' node's stored one, and a node without colour stores the caller's.
                        If bmColor = 0 Then bmColor = BookmarkColorInt
                        If BookmarkColorInt = 0 Then BookmarkColorInt = bmColor
                        ' startPage is where this document begins in the merged file, so the title
                        ' lands there plus the relative offset.
                        bm = InsertBookmark(pdfDoc, parentBookmark, bookmarkTitle, (startPage + relativeBookmarkPage), bmColor)
                    End If

                    Dim firstChildBookmark As pdftron.PDF.Bookmark = Nothing
                    If Children IsNot Nothing Then
                        For Each b In Children
                            ' Source pages are 1-based, so a child pointing at page 3 of a
                            ' document that starts at merged page 5 lands on 5 + (3 - 1) = 7. The
                            ' child goes under bm, which is still the caller's parent when this
                            ' node had no title.
                            Dim newestInsertedBookmark = b.InsertBookmarks(pdfDoc, bm, startPage, (b.PageNumber - 1), b.Text, b.BookmarkColorInt)
                            If firstChildBookmark Is Nothing Then firstChildBookmark = newestInsertedBookmark
                        Next
                    End If

                    ' wenn kein InsertBookmarks logischerweise kein Title vorhanden ist, wird der erste ChildBookmark als root verwendet
                    If bm Is Nothing Then bm = firstChildBookmark

                    ' Leaves the returned top bookmark collapsed in viewers.
                    If bm IsNot Nothing Then bm.SetOpen(False)
                    Return bm
                Catch ex As Exception
                    Throw
                End Try
            End Function
        End Class

        ''' <summary>
        ''' One source file opened through the base document type, with its page count, its outline
        ''' snapshot and the merge item it came from. Its PDF handle can be disposed once its pages
        ''' are copied, because the snapshot is written into the merged document and needs no open
        ''' source.
        ''' </summary>
        Private Class ExistingPDFDocument
            Inherits ExistingPDFFileDocument

            Public Property Path As String
                Get
                    Return _path
                End Get
                Set(value As String)
                    _path = value
                End Set
            End Property

            Private _mergeDocument As IMergeDocument = Nothing
            Public Property MergeDocument As IMergeDocument
                Get
                    Return _mergeDocument
                End Get
                Set(value As IMergeDocument)
                    ' Only after Initialize does a snapshot exist, so only then is the item's
                    ' bookmark colour copied into the snapshot root.
                    _mergeDocument = value
                    If _Bookmark IsNot Nothing Then
                        Dim c As Color = Color.FromArgb(value.BookmarkColor.A, value.BookmarkColor.B, value.BookmarkColor.G, value.BookmarkColor.R)
                        _Bookmark.BookmarkColorInt = c.ToArgb
                    End If
                End Set
            End Property

            Private _Bookmark As Bookmark
            Private Property IncludeExistingBookmarks As Boolean

            Public Property PageCount As Integer

            Public Sub New()
                MyBase.New()
            End Sub

            ''' <summary>
            ''' Must run before MergeDocument is set and before InsertPagesInto or InsertBookmarks,
            ''' since it opens the file and builds the page count and snapshot they use.
            ''' </summary>
            Public Sub Initialize(path As String, includeExistingBookmarks As Boolean)
                Me.Path = path
                init(includeExistingBookmarks)
            End Sub

            Private _sFilename As String = String.Empty
            ''' <summary>
            ''' Falls back to the merge item's file name only when init has not stored a path.
            ''' </summary>
            Public ReadOnly Property Filename As String
                Get
                    If Not String.IsNullOrEmpty(_sFilename) Then
                        Return _sFilename
                    ElseIf MergeDocument IsNot Nothing Then
                        Return MergeDocument.FileName
                    Else
                        Return String.Empty
                    End If
                End Get
            End Property

            Private _mdTemp As IMergeDocument = Nothing

            Public Sub InsertPagesInto(destPdfDoc As PDFDoc)
                ' Appends pages 1 to PageCount after the last page of destPdfDoc, so pages follow
                ' the order of the calls; e.g. a 4-page target receives a 3-page file as pages 5
                ' to 7.
                destPdfDoc.InsertPages(destPdfDoc.GetPageCount + 1, Me._pdfDoc, New PageSet(1, Me.PageCount), PDFDoc.InsertFlag.e_none)
            End Sub

            Protected Overrides Sub Dispose(disposing As Boolean)
                If _mdTemp IsNot Nothing Then
                    DirectCast(_mdTemp, IDisposable).Dispose()
                    _mdTemp = Nothing
                End If

                MyBase.Dispose(disposing)
            End Sub

            ''' <summary>
            ''' Opens the file, counts pages and builds either a full or an empty outline snapshot;
            ''' any failure is rethrown as RAOutputException naming the path, which AddAllPages logs
            ''' before skipping the file.
            ''' </summary>
            Private Sub init(inclBookmark As Boolean)
                Try
                    _sFilename = Path
                    Open(Path)
                    IncludeExistingBookmarks = inclBookmark
                    PageCount = CountPages()
                    If inclBookmark Then
                        _Bookmark = New Bookmark(_pdfDoc)
                    Else
                        _Bookmark = New Bookmark()
                    End If

                Catch ex As Exception
                    Throw New RAOutputException($"Fehler beim Einlesen der PDF-Datei {Path}", ex)
                End Try
            End Sub

            ''' <summary>
            ''' Entry point for a whole document: relative page 0 puts the title bookmark on
            ''' startPage, and the Color is passed as its ARGB integer. Returns Nothing when no
            ''' snapshot exists.
            ''' </summary>
            Public Function InsertBookmarks(
                 pdfDoc As PDFDoc,
                 parentBookmark As pdftron.PDF.Bookmark,
                 startPage As Integer,
                 bookmarkTitle As String,
                 bmColor As Color) As pdftron.PDF.Bookmark

                Return _Bookmark?.InsertBookmarks(pdfDoc, parentBookmark, startPage, 0, bookmarkTitle, bmColor.ToArgb)
            End Function
        End Class

        Private ReadOnly _tracer As Tracer = New Tracer("PDFTronMerge")
        ''' <summary>
        ''' A check that throws is logged and counted as a missing file, so that item is skipped.
        ''' </summary>
        Private Function checkFileToMerge(doc As IMergeDocument) As Boolean
            Try
                Return CBool(RARuntime.Instance.RAFileExist(doc.FileName))
            Catch ex As Exception
                ' Wenn die Datei fehlt, wird sie ignoriert

                _tracer.LogError(ex)
            End Try
            Return False
        End Function

        ''' <summary>
        ''' First merge pass: copies the pages of every readable, non-empty file into a new document
        ''' in Documents order. existingPDFCollection receives exactly the files whose pages were
        ''' appended, in the same order, which the bookmark pass relies on for page offsets.
        ''' </summary>
        Private Function AddAllPages(ByRef existingPDFCollection As LinkedList(Of ExistingPDFDocument), progress As ProgressChangedEventArgs) As ExistingPDFFileDocument
            Dim erg As ExistingPDFFileDocument = Nothing

            erg = New ExistingPDFFileDocument With {._pdfDoc = New PDFDoc}

            For Each doc In Me.Documents
                If checkFileToMerge(doc) Then

                    ' Wenn Fehler unterdrücken
                    Dim md As ExistingPDFDocument = Nothing

                    Try
                        md = New ExistingPDFDocument

                        ' Existing bookmarks are read only when both the merge-wide option and the
                        ' item's own flag are set.
                        md.Initialize(doc.FileName, (Me.IncludeItemsBookmarks And doc.IncludeExistingBookmarks))
                        ' A file with no pages adds nothing and is left out of the collection.
                        If md.PageCount > 0 Then
                            md.InsertPagesInto(erg._pdfDoc)

                            ' Set after Initialize so the snapshot exists and takes the item's
                            ' colour.
                            md.MergeDocument = doc
                            existingPDFCollection.AddLast(md)
                        End If
                    Catch ex As Exception
                        ' z.B. wenn es keine pdf ist

                        _tracer.LogError(ex)
                    Finally
                        Try
                            ' The source is disposed in every case, even when kept in the
                            ' collection; only its page count, merge item and snapshot are used
                            ' later.
                            If md IsNot Nothing Then md.Dispose()
                        Catch ex As Exception

                            _tracer.LogError(ex)
                        End Try
                    End Try

                End If

                ' Progress advances once per item, skipped or not, covering the first half of the
                ' progress range.
                progress.Current += 1
                RaiseEvent ProgressChanged(Me, progress)
            Next

            Return erg

        End Function

        Public Property EmbedFonts As Boolean Implements IPDFDocumentsMerge.EmbedFonts, IFileConversionPDFOptions.EmbedFonts

        Public Property IncludeItemsBookmarks As Boolean Implements IPDFDocumentsMerge.IncludeItemsBookmarks

        Public Property OptimizeFonts As Boolean Implements IPDFDocumentsMerge.OptimizeFonts

        Public Property OptimizeRemoveNamedDests As Boolean Implements IPDFDocumentsMerge.OptimizeRemoveNamedDests

        Public Property OptimizeStreamCompression As Boolean Implements IPDFDocumentsMerge.OptimizeStreamCompression

        Public Property PDFSpecification As PDFSpecification Implements IPDFDocumentsMerge.PDFSpecification, IFileConversionPDFOptions.PDFSpecification

        Public Property ViewerOption_BookmarkVisible As Boolean Implements IPDFDocumentsMerge.ViewerOption_BookmarkVisible

        Public Event ProgressChanged As ProgressChangedEventHandler Implements IPDFDocumentsMerge.ProgressChanged

        Public Property Documents As IEnumerable(Of IMergeDocument) Implements IPDFDocumentsMerge.Documents

        Public Property DocumentInfo As IDocumentInfo Implements IPDFDocumentsMerge.DocumentInfo

        Public Property DefaultPageOrientation As PageOrientation Implements IFileConversionPDFOptions.DefaultPageOrientation

        ''' <summary>
        ''' Returns False without doing anything when the output path is empty or there are no
        ''' documents. Otherwise it returns True, even if no file was readable or the save failed,
        ''' since those are only logged; other failures become RAOutputException.
        ''' </summary>
        Public Function Merge(OutputPDFFile As String) As Boolean Implements IPDFDocumentsMerge.Merge
            If Not String.IsNullOrEmpty(OutputPDFFile) AndAlso
                Me.Documents.Any Then

                Dim erg As ExistingPDFFileDocument = Nothing

                Try
                    Dim collection As New LinkedList(Of ExistingPDFDocument)
                    ' Two steps per document, one in AddAllPages and one in the bookmark pass;
                    ' e.g. 3 items with one missing reach 5 of 6, and the final step sets 6.
                    Dim progress As New ProgressChangedEventArgs(0, (2 * Documents.Count))
                    RaiseEvent ProgressChanged(Me, progress)
                    erg = AddAllPages(collection, progress)

                    ' Merged page where the current document starts, advanced by the same page
                    ' counts and order AddAllPages used when appending.
                    Dim PageNumber As Integer = 1
                    Dim firstPageNumber As Boolean = False
                    ' lastBookmark is set once, to the first non-Nothing result, so every later
                    ' IsChild item nests under that first bookmark, not under the most recent one.
                    Dim lastBookmark As pdftron.PDF.Bookmark = Nothing
                    Dim pdfBookmark As pdftron.PDF.Bookmark = Nothing
                    For Each item In collection
                        Try
                            Dim tempComment As String = item.MergeDocument.Comment
                            ' Null and empty comments both mean no title bookmark, so that
                            ' document's own outline entries go directly under the chosen parent
                            ' or become top-level entries.
                            If Not firstPageNumber Then
                                ' erster itemtext ist null
                                ' wenn nicht gesetzt oder leerer string, dann kein inhaltsverzeichnis vorhanden
                                If tempComment IsNot Nothing AndAlso tempComment.Length.Equals(0) Then
                                    tempComment = Nothing
                                End If
                                firstPageNumber = True
                            Else
                                ' alles nach dem ersten itemtext ist null oder leerer string
                                If tempComment Is Nothing Then tempComment = String.Empty
                            End If

                            ' Items not marked IsChild, and IsChild items met before any bookmark
                            ' exists, get no parent and so become top-level entries.
                            pdfBookmark = item.InsertBookmarks(erg._pdfDoc, If(item.MergeDocument.IsChild, lastBookmark, Nothing), PageNumber, tempComment, item.MergeDocument.BookmarkColor)
                            If lastBookmark Is Nothing Then lastBookmark = pdfBookmark
                            PageNumber += item.PageCount
                        Catch ex As Exception
                            _tracer.LogError(ex)
                        End Try

                        progress.Current += 1
                        RaiseEvent ProgressChanged(Me, progress)
                    Next

                    ' When no document was kept, nothing is written to OutputPDFFile.
                    If collection.Count > 0 Then
                        ' The fallback asks for page 0; InsertBookmark adds an entry only when
                        ' that yields a valid page.
                        Try
                            ' Wenn kein Bookmark vorhanden ist, einen DUMMY aufnehmen
                            If lastBookmark Is Nothing Then Bookmark.InsertBookmark(erg._pdfDoc, Nothing, String.Empty, 0)
                        Catch ex As Exception
                            _tracer.LogError(ex)
                        End Try

                        Try
                            ' Sets whether viewers open the merged file with the bookmark panel
                            ' shown.
                            Dim PDFdocViewMode = erg._pdfDoc.GetViewPrefs()
                            If ViewerOption_BookmarkVisible Then
                                PDFdocViewMode.SetPageMode(PDFDocViewPrefs.PageMode.e_UseBookmarks)
                            Else
                                PDFdocViewMode.SetPageMode(PDFDocViewPrefs.PageMode.e_UseNone)
                            End If
                        Catch ex As Exception
                            _tracer.LogError(ex)
                        End Try

                        _tracer.LogInfo("Jetzt wird die entgültige Datei gespeichert")

                        Try
                            ' Me is passed with DocumentInfo as the source of the option
                            ' properties implemented here; a failed save is only logged.
                            PDFTronBased.Save(erg._pdfDoc, DocumentInfo, Me, OutputPDFFile)
                        Catch ex As Exception
                            _tracer.LogError(ex)
                        End Try
                    End If

                    progress.Current = progress.UpperBound
                    RaiseEvent ProgressChanged(Me, progress)

                    Return True

                Catch ex As Exception
                    Throw New RAOutputException("Fehler beim Zusammenführen von mehrerern PDF-Dateien.", ex)
                Finally
                    Try
                        ' The merged document is disposed on every path out of the Try.
                        If erg IsNot Nothing Then erg.Dispose()
                    Catch ex As Exception
                        _tracer.LogError(ex)
                    End Try
                End Try
            End If

            Return False

        End Function
    End Class
End Namespace

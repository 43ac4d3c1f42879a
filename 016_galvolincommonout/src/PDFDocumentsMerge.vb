' Merges a list of PDF documents into one output file, adds a bookmark outline, and sends progress
' events while it works. The public class is a collection of MergeDocument items. Its settings and
' Merge calls are passed on to a backend chosen once at construction: either a PDFTronLib class or
' the nested class built on PXCProLib. The nested backend works in stages. It opens a placeholder
' file and appends every readable source's pages to it. It then rebuilds bookmarks from each
' source's own outline, shifted by the page offset, and writes to a temporary file. Finally it
' copies that file, or a PDF/A conversion of it, to the requested path.
Imports System.Runtime.InteropServices
Imports galvolin.common.contracts
#Disable Warning BC40005
#Enable Warning BC40005

Partial Public Class PDFDocumentsMerge
    Inherits MergeDocuments
    Implements IPDFDocumentsMerge

    ''' <summary>
    ''' The backend that every PDF property and Merge are passed to; each constructor sets it
    ''' through init, so it is never Nothing after construction.
    ''' </summary>
    Private _implementation As IPDFDocumentsMerge

    ''' <summary>
    ''' Runs once before the type is first used, so the assembly resolver is in place before either
    ''' backend's assemblies are loaded.
    ''' </summary>
    Shared Sub New()
        Selvolio.Common.AssemblyResolveHelper.AssemblyResolver.Init()
    End Sub

    Public Sub New()
        MyBase.New()
        Me.init()
    End Sub

    ''' <summary>
    ''' Must run before any option is set, because the option properties have no storage of their
    ''' own and read or write straight through _implementation.
    ''' </summary>
    Private Sub init()
        ' Backend choice depends only on whether runtime data entry 283 contains the marker text;
        ' otherwise the nested PXCProLib-based class is used.
        If galvolin.common.ramain.RARuntime.Instance.RADat(283).Contains("#70343") Then
            _implementation = New PDFTronLib.PDFDocumentsMerge
        Else
            _implementation = New PDFDocumentsMerge_PDFXChange
        End If

        ' Gives the backend this collection as its document list at once, so the backend can
        ' enumerate this collection before Merge is called.
        _implementation.Documents = Me
        Me.IncludeItemsBookmarks = True   'alles drinnen lassen bzw. bookmarks übernehmen

    End Sub

    ''' <summary>
    ''' Calls init directly rather than chaining, then applies the optimization flags to the new
    ''' backend; EmbedFonts keeps the backend's default.
    ''' </summary>
    Public Sub New(ByVal bOptimizeFonts As Boolean,
                   ByVal bOptimizeStreamCompression As Boolean,
                   ByVal bOptimizeRemoveNamedDests As Boolean)
        Me.init()

        _implementation.OptimizeFonts = bOptimizeFonts
        _implementation.OptimizeRemoveNamedDests = bOptimizeRemoveNamedDests

        _implementation.OptimizeStreamCompression = bOptimizeStreamCompression
    End Sub

    Public Sub New(ByVal bOptimizeFonts As Boolean)
        ' Chains to the three-flag constructor with stream compression and named-destination
        ' removal both off.
        Me.New(bOptimizeFonts, False, False)
    End Sub

    Public Sub New(ByVal bOptimizeFonts As Boolean,
                   ByVal bOptimizeStreamCompression As Boolean)
        Me.New(bOptimizeFonts, bOptimizeStreamCompression, False)
    End Sub

    ''' <summary>
    ''' Re-raises backend progress with this object as sender, so subscribers never see the internal
    ''' backend instance.
    ''' </summary>
    Private Sub OnProgressChanged(sender As Object, e As ProgressChangedEventArgs)
        RaiseEvent ProgressChanged(Me, e)
    End Sub

    Public Overrides ReadOnly Property defaultExt As String
        Get
            Return ".pdf"
        End Get
    End Property

    Public Overrides ReadOnly Property fileType As galvolin.common.contracts.PreviewType
        Get
            Return galvolin.common.contracts.PreviewType.PDF
        End Get
    End Property

    ''' <summary>
    ''' Like the other option properties, this keeps no value here, so a value set before the
    ''' backend changes would not carry over.
    ''' </summary>
    Public Property EmbedFonts As Boolean Implements IPDFDocumentsMerge.EmbedFonts
        Get
            Return _implementation.EmbedFonts
        End Get
        Set(value As Boolean)
            _implementation.EmbedFonts = value
        End Set
    End Property

    Public Property IncludeItemsBookmarks As Boolean Implements IPDFDocumentsMerge.IncludeItemsBookmarks
        Get
            Return _implementation.IncludeItemsBookmarks
        End Get
        Set(ByVal value As Boolean)
            _implementation.IncludeItemsBookmarks = value
        End Set
    End Property

    Public Property OptimizeFonts() As Boolean Implements IPDFDocumentsMerge.OptimizeFonts
        Get
            Return _implementation.OptimizeFonts
        End Get
        Set(ByVal value As Boolean)
            _implementation.OptimizeFonts = value
        End Set
    End Property

    Public Property OptimizeRemoveNamedDests As Boolean Implements IPDFDocumentsMerge.OptimizeRemoveNamedDests
        Get
            Return _implementation.OptimizeRemoveNamedDests
        End Get
        Set(value As Boolean)
            _implementation.OptimizeRemoveNamedDests = value
        End Set
    End Property

    Public Property OptimizeStreamCompression() As Boolean Implements IPDFDocumentsMerge.OptimizeStreamCompression
        Get
            Return _implementation.OptimizeStreamCompression
        End Get
        Set(ByVal value As Boolean)
            _implementation.OptimizeStreamCompression = value
        End Set
    End Property

    Public Property PDFSpecification() As PDFSpecification Implements IPDFDocumentsMerge.PDFSpecification
        Get
            Return _implementation.PDFSpecification
        End Get
        Set(ByVal value As PDFSpecification)
            _implementation.PDFSpecification = value
        End Set
    End Property

    ''' <summary>
    ''' Only raised while Merge is running, because the handler that forwards backend progress is
    ''' attached only for the length of that call.
    ''' </summary>
    Public Event ProgressChanged(sender As Object, e As ProgressChangedEventArgs) Implements IPDFDocumentsMerge.ProgressChanged

    ''' <summary>
    ''' Prepares the documents, passes the merge to the backend with progress forwarding attached,
    ''' and always detaches the backend afterwards.
    ''' </summary>
    Public Overrides Function Merge(ByVal OutputPDFFile As String) As Boolean Implements IPDFDocumentsMerge.Merge

        ' When a document's interface view reports a different comment or bookmark color than its
        ' class view, the class values are written through the interface so the backend sees them.
        For Each doc As MergeDocument In Me
            Dim xdoc As IMergeDocument = doc
            If doc.Comment <> xdoc.Comment Then
                xdoc.Comment = doc.Comment
            End If
            If doc.BookmarkColor <> xdoc.BookmarkColor Then
                xdoc.BookmarkColor = doc.BookmarkColor
            End If
        Next

        ' Re-attached here because the previous Merge call cleared it in its Finally block.
        _implementation.Documents = Me

        If Me.PDFSpecification = Nothing Then
            _implementation.PDFSpecification = NewPDFDocument.DefaultPDFSpecification
        Else
            _implementation.PDFSpecification = contracts.PDFSpecification.DefaultPDFVersion
        End If

        ' Attached just before the merge so progress reaches this object's subscribers during the
        ' backend's work.
        AddHandler _implementation.ProgressChanged, AddressOf OnProgressChanged

        Try
            Return _implementation.Merge(OutputPDFFile)

        Finally
            ' Clearing the list and removing the handler keeps repeated Merge calls from stacking
            ' duplicate handlers and stops the backend holding this collection after the call.
            _implementation.Documents = Nothing
            RemoveHandler _implementation.ProgressChanged, AddressOf OnProgressChanged
        End Try
    End Function

    ''' <summary>
    ''' Legacy view of PDFSpecification, mapped both ways between the two enumerations.
    ''' </summary>
    <Obsolete("Verwenden statt dieser Property, die property PDFSpecification")>
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
    <System.ComponentModel.Browsable(False)>
    Public Property PDFVersion() As galvolin.common.out.Printing.PrintDocument.PDFPrintDocument.EnumPDFVersion
        Get
            ' Only 1.3 and 1.4 map to their own versions; every other specification, for example
            ' PDFA_1_4, is reported as version 1.5.
            Select Case Me.PDFSpecification
                Case contracts.PDFSpecification.PDF1_3
                    Return galvolin.common.out.Printing.PrintDocument.PDFPrintDocument.EnumPDFVersion.PDFVersion_1_3
                Case contracts.PDFSpecification.PDF1_4
                    Return galvolin.common.out.Printing.PrintDocument.PDFPrintDocument.EnumPDFVersion.PDFVersion_1_4
                Case contracts.PDFSpecification.PDF1_5
                    Return galvolin.common.out.Printing.PrintDocument.PDFPrintDocument.EnumPDFVersion.PDFVersion_1_5
                Case Else
                    Return galvolin.common.out.Printing.PrintDocument.PDFPrintDocument.EnumPDFVersion.PDFVersion_1_5
            End Select
        End Get
        Set(ByVal value As galvolin.common.out.Printing.PrintDocument.PDFPrintDocument.EnumPDFVersion)
            ' Values without a matching case leave PDFSpecification unchanged.
            Select Case value
                Case galvolin.common.out.Printing.PrintDocument.PDFPrintDocument.EnumPDFVersion.PDFVersion_1_3
                    Me.PDFSpecification = contracts.PDFSpecification.PDF1_3
                Case galvolin.common.out.Printing.PrintDocument.PDFPrintDocument.EnumPDFVersion.PDFVersion_1_4
                    Me.PDFSpecification = contracts.PDFSpecification.PDF1_4
                Case galvolin.common.out.Printing.PrintDocument.PDFPrintDocument.EnumPDFVersion.PDFVersion_1_5
                    Me.PDFSpecification = contracts.PDFSpecification.PDF1_5
            End Select
        End Set
    End Property

    ''' <summary>
    ''' Re-renders a source PDF into a new temporary PDF by printing it, with all fonts drawn as
    ''' curves and no transparent background; returns the temp path, or Nothing when the source has
    ''' no pages.
    ''' </summary>
    Private Shared Function CreateNewPdfFromPdf(ByVal sourcePdf As String) As String
        Dim tmpf As String = galvolin.common.out.General.FileSystem.GetTempFile(".pdf", "MGxxx")
        Using ppd As New galvolin.common.out.Printing.PrintDocument.PDFPrintDocument
            ppd.RenderTarget = galvolin.common.out.Printing.PrintDocument.PDFPrintDocument.EnumRenderTarget.eRenderTarget_Printing
            ppd.RenderParametersFlags = galvolin.common.out.Printing.PrintDocument.PDFPrintDocument.EnumRenderParametersFlags.eRenderParameter_NoTransparentBkgnd Or galvolin.common.out.Printing.PrintDocument.PDFPrintDocument.EnumRenderParametersFlags.eRenderParameter_AllFontsAsCurves
            Using ppr As New galvolin.common.out.Printing.PrintController.PDFPrintController(tmpf)
                ppd.FileName = sourcePdf
                ppd.PrintController = ppr
                ' The page count is read after the controller is attached and before printing, so
                ' an empty source stops here without printing anything.
                If ppd.CountPages() <= 0 Then
                    mMain.clsDebug.Monitor("ExistingPDFDocument", "the pdf has no pages, OK")
                    Return Nothing
                End If
                ppd.PrintingBounds = galvolin.common.out.Printing.PrintingBounds.PrintableBounds
                ppd.Print()
            End Using
        End Using
        Return tmpf
    End Function

    ''' <summary>
    ''' The explicit interface members pass straight to the backend, like the public ones.
    ''' </summary>
    Private Property IPDFDocumentsMerge_ViewerOption_BookmarkVisible As Boolean Implements IPDFDocumentsMerge.ViewerOption_BookmarkVisible
        Get
            Return _implementation.ViewerOption_BookmarkVisible
        End Get
        Set(value As Boolean)
            _implementation.ViewerOption_BookmarkVisible = value
        End Set
    End Property

    ''' <summary>
    ''' Reading through the interface always gives this collection; the setter has no body, so
    ''' assignments made through the interface have no effect.
    ''' </summary>
    Private Property IPDFDocumentsMerge_Documents As IEnumerable(Of IMergeDocument) Implements IPDFDocumentsMerge.Documents
        Get
            Return Me
        End Get
        Set(value As IEnumerable(Of IMergeDocument))
        End Set
    End Property

    ''' <summary>
    ''' Creates an empty DocumentInfo on the backend the first time it is read, so callers can set
    ''' fields on the result without checking for Nothing.
    ''' </summary>
    Public Overrides Property DocumentInfo As IDocumentInfo
        Get
            If _implementation.DocumentInfo Is Nothing Then
                _implementation.DocumentInfo = New DocumentInfo()
            End If
            Return _implementation.DocumentInfo
        End Get
        Set(value As IDocumentInfo)
            _implementation.DocumentInfo = value
        End Set
    End Property

    ''' <summary>
    ''' Unlike the public DocumentInfo, this interface view does not create an instance and can
    ''' return Nothing.
    ''' </summary>
    Private Property IPDFDocumentsMerge_DocumentInfo As IDocumentInfo Implements IPDFDocumentsMerge.DocumentInfo
        Get
            Return _implementation.DocumentInfo
        End Get
        Set(value As IDocumentInfo)
            _implementation.DocumentInfo = value
        End Set
    End Property

#Region "PDFXChange Implementation"

    ''' <summary>
    ''' Backend built on PXCProLib native handles; it owns the merged document handle for the length
    ''' of one Merge call and releases it in Merge's Finally block.
    ''' </summary>
    Private Class PDFDocumentsMerge_PDFXChange
        Implements IPDFDocumentsMerge

        ''' <summary>
        ''' Passed to every PXCp_Initialize call, both for the output handle and for each source
        ''' handle.
        ''' </summary>
        Private Const LICENSE_KEY As String = "YOUR-PDFXCHANGE-LICENSE-KEY"
        Private Const COMPANY As String = "YOUR-PDFXCHANGE-DEVELOPER-CODE"

        ''' <summary>
        ''' Only the constructor writes to the tracer; the merge steps log through Helper and
        ''' clsDebug.
        ''' </summary>
        Private _tracer As galvolin.common.out.Logging.Tracer
        Private m_bOptimizeFonts As Boolean
        Private m_bOptimizeRemoveNamedDests As Boolean
        Private m_bOptimizeStreamCompression As Boolean
        Private m_PDFVersion As contracts.PDFSpecification

        Public Event ProgressChanged(sender As Object, e As ProgressChangedEventArgs) Implements IPDFDocumentsMerge.ProgressChanged

        ''' <summary>
        ''' Starts with no optimizations, the default PDF specification from NewPDFDocument, and
        ''' font embedding taken from the global printing settings.
        ''' </summary>
        Public Sub New()
            _tracer = New galvolin.common.out.Logging.Tracer("PDFXChangeMerge")
            m_bOptimizeFonts = False
            m_bOptimizeRemoveNamedDests = False
            m_bOptimizeStreamCompression = False
            m_PDFVersion = NewPDFDocument.DefaultPDFSpecification
            EmbedFonts = PrintingSettings.PDFEmbedFonts
            _tracer.LogInfo("Ctor")
        End Sub

        Public Property OptimizeFonts As Boolean Implements IPDFDocumentsMerge.OptimizeFonts
            Get
                Return m_bOptimizeFonts
            End Get
            Set(value As Boolean)
                m_bOptimizeFonts = value
            End Set
        End Property

        Public Property OptimizeRemoveNamedDests As Boolean Implements IPDFDocumentsMerge.OptimizeRemoveNamedDests
            Get
                Return m_bOptimizeRemoveNamedDests
            End Get
            Set(value As Boolean)
                m_bOptimizeRemoveNamedDests = value
            End Set
        End Property

        Public Property OptimizeStreamCompression As Boolean Implements IPDFDocumentsMerge.OptimizeStreamCompression
            Get
                Return m_bOptimizeStreamCompression
            End Get
            Set(value As Boolean)
                m_bOptimizeStreamCompression = value
            End Set
        End Property

        Public Property EmbedFonts As Boolean Implements IPDFDocumentsMerge.EmbedFonts

        Public Property PDFSpecification As contracts.PDFSpecification Implements IPDFDocumentsMerge.PDFSpecification
            Get
                Return m_PDFVersion
            End Get
            Set(value As contracts.PDFSpecification)
                m_PDFVersion = value
            End Set
        End Property

        Public Property IncludeItemsBookmarks As Boolean Implements IPDFDocumentsMerge.IncludeItemsBookmarks

        Public Property ViewerOption_BookmarkVisible As Boolean Implements IPDFDocumentsMerge.ViewerOption_BookmarkVisible

        Public Property Documents As IEnumerable(Of IMergeDocument) Implements IPDFDocumentsMerge.Documents

        Public Property DocumentInfo As IDocumentInfo Implements IPDFDocumentsMerge.DocumentInfo

        Private Shared Function IS_DS_SUCCESSFUL(X As Integer) As Boolean

            Return ((X And &H80000000) = &H0)
        End Function

        ''' <summary>
        ''' Turns a failing native result code into an RAOutputException carrying the library's
        ''' message, so the try blocks around each native step can catch it like any other error.
        ''' </summary>
        Private Shared Sub CheckForError(res As Integer)
            If PXCProLib.PXError.IS_DS_FAILED(res) Then
                Throw New contracts.Exceptions.RAOutputException(PXCProLib.PXError.ErrorMessage(res, False))
            End If
        End Sub

        ''' <summary>
        ''' Writes a one-page 10 by 10 mm PDF, giving the native library a valid document to open
        ''' and append pages to; Merge later removes this page.
        ''' </summary>
        Private Sub CreateEmptySinglePagedPDFFile(destinationFile As String)
            Using doc = New NewPDFDocument
                'Wir erzeugen eine leere PDF-Datei:
                doc.ScaleMode = NewPDFDocument.EnumScaleMode.Millimeters
                doc.AddPage(10.0, 10.0)
                doc.Save(destinationFile)
            End Using
        End Sub

        ''' <summary>
        ''' Builds the merged document in native memory: it opens the placeholder file, appends each
        ''' source's pages in list order, and collects the sources that contributed pages. It
        ''' returns the open handle, which the caller must release.
        ''' </summary>
        Private Function AddAllPages(ByVal OutputPDFFile As String, ByRef existingPDFCollection As LinkedList(Of ExistingPDFDocument), progress As ProgressChangedEventArgs) As IntPtr
            Dim newPdfHandle As IntPtr = IntPtr.Zero

            'anzulegende Datei ist immer EineLeereSeite, da vergrößern und anhängen immer geht
            CreateEmptySinglePagedPDFFile(OutputPDFFile)

            'Also rein mit den Dokumenten
            CheckForError(PXCProLib.PXCp_Initialize(newPdfHandle, LICENSE_KEY, COMPANY))

            'Wir öffnen die eine Single Page-Datei ohne neue Bookmarks anzulegen:
            CheckForError(PXCProLib.PXCp_ReadDocumentW(newPdfHandle, OutputPDFFile, 0))

            ' A document that fails the existence check, or throws while loading, is skipped; the
            ' loop goes on with the next one.
            For Each doc As MergeDocument In Me.Documents
                If checkFileToMerge(doc) Then
                    'The File is OK: -> merge it.
                    Dim existingFile As ExistingPDFDocument = Nothing
                    Try
                        existingFile = New ExistingPDFDocument
                        ' Existing bookmarks are read only when both the merge-wide switch and the
                        ' document's own switch are on.
                        existingFile.Initialize(doc.FileName, Me.IncludeItemsBookmarks And doc.IncludeExistingBookmarks)
                        If existingFile.PageCount > 0 Then
                            existingFile.InsertPagesInto(newPdfHandle)
                            ' Assigned after Initialize so that the setter can copy the document's
                            ' bookmark color into the loaded bookmark tree.
                            existingFile.MergeDocument = doc
                            existingPDFCollection.AddLast(existingFile)
                        End If
                    Catch ex As Exception
                        Helper.ErrorMessage(ex, True)
                    Finally
                        ' The source's native handle is released right after its pages are copied,
                        ' but the object stays in the list with its PageCount and bookmark tree
                        ' for the bookmark pass.
                        Try
                            If Not existingFile Is Nothing Then
                                existingFile.Release()
                            End If
                        Catch ex2 As Exception
                            Helper.ErrorMessage(ex2, True)
                        End Try
                    End Try
                End If
                ' Counts one step for every document, including skipped ones, which is the first
                ' half of the 2 * count progress range.
                progress.Current += 1
                RaiseEvent ProgressChanged(Me, progress)
            Next

            'Wir löschen die Pseudoseite aus der Datei
            'nachdem wir nun die wirklich anfallenden Seiten hinzugefügt haben
            If newPdfHandle <> IntPtr.Zero Then
                ' Page 0 is the placeholder, so after this the merged page indices start with the
                ' first source's first page.
                CheckForError(PXCProLib.PXCp_RemovePage(newPdfHandle, 0))
            End If

            'Generierte Bookmarks löschen.
            'da zusammengesuchte bookmarks, bei sav in pdfv13 ein Speicherfehler auftaucht
            Try
                If newPdfHandle <> IntPtr.Zero Then
                    ' Copied pages may bring bookmarks along; clearing them all means the outline
                    ' Merge builds afterwards is the only one. A failure here is only logged.
                    CheckForError(PXCProLib.PXCp_BMDeleteAllItems(newPdfHandle))
                End If
            Catch ex As Exception
                Helper.ErrorMessage(ex, True)
            End Try
            Return newPdfHandle
        End Function

        ''' <summary>
        ''' Returns False without doing anything when the output path is empty or there are no
        ''' documents. It throws RAOutputException when a step outside the inner try blocks fails.
        ''' </summary>
        Public Function Merge(OutputPDFFile As String) As Boolean Implements IPDFDocumentsMerge.Merge
            If String.IsNullOrEmpty(OutputPDFFile) Then
                Return False
            End If
            If Not Me.Documents.Any Then
                Return False
            End If

            Dim newPdfHandle As IntPtr = IntPtr.Zero

            ' Keeps the requested path; OutputPDFFile is then reused for a temp file, and the
            ' finished result is copied to pdfOutput only in the Finally block.
            Dim pdfOutput As String = OutputPDFFile
            'kann möglicherweise Windows Sharing Violation auslösen:
            Try
                Dim mergePDFs As New LinkedList(Of ExistingPDFDocument)

                ' The range has two steps per document: one in AddAllPages and one in the bookmark
                ' loop. For example, with 3 documents the upper bound is 6.
                Dim progress = New ProgressChangedEventArgs(0, 2 * Me.Documents.Count)
                RaiseEvent ProgressChanged(Me, progress)

                ' All native writing goes to a temporary file first.
                OutputPDFFile = galvolin.common.out.General.FileSystem.GetTempFile(".pdf", "MG")
                newPdfHandle = AddAllPages(OutputPDFFile, mergePDFs, progress)

                'Wir starten alle Bookmarks in PDF-File 1
                Dim pdfPage As Integer = 0
                ' Despite its name, this flag becomes True once the first merged document has been
                ' handled; the comment is normalized differently for that first document.
                Dim isFirstComment As Boolean = False
                Dim defaultCommentParent As IntPtr = IntPtr.Zero
                Dim defaultCommentHandle As IntPtr = IntPtr.Zero

                ' Only documents whose pages were copied are in mergePDFs, so the page offsets
                ' below line up with the merged file.
                For Each pdfDoc As ExistingPDFDocument In mergePDFs
                    Try
                        Dim comment As String = pdfDoc.MergeDocument.Comment
                        If Not isFirstComment Then
                            ' For the first document an empty comment becomes Nothing; for later
                            ' ones Nothing becomes an empty string. Either way,
                            ' Bookmark.InsertBookmarks adds no heading for an empty or missing
                            ' title.
                            If Not comment Is Nothing AndAlso comment.Length.Equals(0) Then
                                comment = Nothing
                            End If
                            isFirstComment = True
                        Else
                            If comment Is Nothing Then
                                comment = String.Empty
                            End If
                        End If
                        ' Child documents are nested under the first captured bookmark handle;
                        ' before one exists, defaultCommentParent is zero and they are placed at
                        ' top level.
                        defaultCommentHandle = pdfDoc.InsertBookmarks(newPdfHandle, If(pdfDoc.MergeDocument.IsChild, defaultCommentParent, IntPtr.Zero), pdfPage, comment, pdfDoc.MergeDocument.BookmarkColor)
                        ' Only the first non-zero handle is kept. If the first document has no
                        ' comment but has its own bookmarks, InsertBookmarks returns its first
                        ' child, so that bookmark becomes the parent.
                        If defaultCommentParent = IntPtr.Zero Then
                            'Soft- und Hardcopy: die Index-/Beanstandungsformulare immer als Child des ersten Standardkommentars
                            defaultCommentParent = defaultCommentHandle
                        End If
                        ' Running page offset. For example, documents of 3 and 2 pages start at
                        ' merged pages 0 and 3.
                        pdfPage += pdfDoc.PageCount
                    Catch ex As Exception
                        Helper.ErrorMessage(ex, True)
                    End Try
                    progress.Current += 1
                    RaiseEvent ProgressChanged(Me, progress)
                Next

                ' If no source added pages, nothing is saved, and the Finally block finds no temp
                ' file to copy.
                If mergePDFs.Count > 0 Then

                    Try
                        'If sth. goes wrong with insert bookmarks, we need one Bookmark in the PDF, 
                        '	so we insert an empty one on the top of the ParentBookmered...
                        If defaultCommentParent = IntPtr.Zero Then
                            ' Makes sure the output has at least one bookmark: an untitled
                            ' top-level entry pointing at page 0.
                            PDFDocumentsMerge_PDFXChange.Bookmark.InsertBookmark(newPdfHandle, IntPtr.Zero, String.Empty, 0, 0)
                        End If
                    Catch ex As Exception
                        Helper.ErrorMessage(ex, True)
                    End Try

                    '15.12.2015: 7.11 RAM14t Bookmark lenkt nicht an den Anfang bei Ansicht des Dokuments
                    Try
                        Dim prefer As Integer = 0

                        ' Reads the existing preference bits, then sets or clears bit 256 from
                        ' ViewerOption_BookmarkVisible, leaving all other bits as they were.
                        PXCProLib.PXCp_GetViewerPreferences(newPdfHandle, prefer)
                        If Me.ViewerOption_BookmarkVisible Then
                            prefer = prefer Or 256
                        Else
                            prefer = prefer And (Not 256)
                        End If
                        CheckForError(PXCProLib.PXCp_SetViewerPreferences(newPdfHandle, prefer))
                    Catch ex As Exception
                        Helper.ErrorMessage(ex, True)
                    End Try
                    'Falls vorher irgendwas schief lief,
                    'muss die Ausgabe trotzdem jetzt gerettet werden:
                    mMain.clsDebug.Monitor("Merge", "Jetzt wird die entgültige Datei gespeichert")
                    Try
                        ' A save failure is only logged, so the Finally block still releases the
                        ' handle and copies whatever temp file exists.
                        CheckForError(Save(newPdfHandle, OutputPDFFile))
                    Catch ex As Exception
                        Helper.ErrorMessage(ex, True)
                    End Try
                End If

                ' Jumps to the end because skipped documents never advance the second half. For
                ' example, with 3 documents and one missing, the count reaches 5 and is set to 6
                ' here.
                progress.Current = progress.UpperBound
                RaiseEvent ProgressChanged(Me, progress)

                Return True
            Catch ex As Exception
                ' Any error that escapes the inner try blocks is wrapped once, keeping the
                ' original error as the inner exception.
                Throw New contracts.Exceptions.RAOutputException("Fehler beim Zusammenführen von mehrerern PDF-Dateien.", ex)
            Finally
                ' The native handle is released before the file copy, so the library no longer
                ' holds the merged document when the file is read.
                Try
                    If newPdfHandle <> IntPtr.Zero Then
                        Dim ret = PXCProLib.PXCp_Release(newPdfHandle)
                        Dim r As String = Nothing
                        If PXCProLib.PXError.IS_DS_FAILED(ret) Then
                            r = PXCProLib.PXError.ErrorMessage(ret, False)
                        Else
                            r = "OK"
                        End If
                        mMain.clsDebug.Monitor("Merge", "Closing file: " & r)
                    End If
                Catch ex As Exception
                    Helper.ErrorMessage(ex, True)
                End Try

                ' The temp file is missing when nothing was saved, and then the requested path is
                ' left untouched.
                If System.IO.File.Exists(OutputPDFFile) Then

                    ' With the PDF999Opti_1_4 flag set, the PDFTronLib converter turns the merged
                    ' file into PDF/A and copies the document info onto the result. The conversion
                    ' uses a second temp file, which is copied to the requested path and deleted.
                    If m_PDFVersion.HasFlag(contracts.PDFSpecification.PDF999Opti_1_4) Then
                        'convert back to pdfa:
                        Dim fc = New galvolin.common.out.PDFTronLib.FileConversion
                        If Not Me.DocumentInfo Is Nothing Then
                            fc.Author = Me.DocumentInfo.Author
                            fc.Creator = Me.DocumentInfo.Creator
                            fc.KeyWords = Me.DocumentInfo.KeyWords
                            fc.Subject = Me.DocumentInfo.Subject
                            fc.Title = Me.DocumentInfo.Title
                        End If
                        fc.PDFSpecification = m_PDFVersion
                        mMain.clsDebug.Trace("Merge", $"Start converting to PDF/A: {pdfOutput}")
                        Dim temp = galvolin.common.out.General.FileSystem.GetTempFile(".pdf", "MGC")
                        fc.Convert(OutputPDFFile, temp, galvolin.common.ramain.FileType.PDFA)
                        galvolin.common.ramain.RAFileHelper.CopyFile(temp, pdfOutput)
                        galvolin.common.out.General.FileSystem.KillFile(temp, False)
                        mMain.clsDebug.Trace("Merge", $"End converting to PDF/A: {pdfOutput}")
                    Else
                        ' Without the flag, the merged temp file is copied to the requested path
                        ' unchanged.
                        galvolin.common.ramain.RAFileHelper.CopyFile(OutputPDFFile, pdfOutput)
                    End If
                    ' The first temp file is deleted in both branches once its content has been
                    ' copied.
                    galvolin.common.out.General.FileSystem.KillFile(OutputPDFFile, False)
                End If
            End Try

        End Function

        ''' <summary>
        ''' Applies the optional optimizations, document info and spec version, then writes the file
        ''' and returns the native write result for the caller to check. Each step before the write
        ''' fails on its own, being logged and skipped.
        ''' </summary>
        Private Function Save(pdfHandle As IntPtr, FileNameToMerge As String) As Integer
            Dim result As Integer = 0

            'Enable optimization compression, return DY_SUCCESS
            '   on success, see PXC_OpenFile for error values on failure.
            Try
                If OptimizeRemoveNamedDests Then

                    CheckForError(PXCProLib.PXCp_OptimizeRemoveNamedDests(pdfHandle))
                End If
            Catch ex As Exception
                Helper.ErrorMessage(ex, True)
            End Try


            Try
                If OptimizeStreamCompression Then
                    CheckForError(PXCProLib.PXCp_OptimizeStreamCompression(pdfHandle))
                End If
            Catch ex As Exception
                Helper.ErrorMessage(ex, True)
            End Try

            Try
                ' Document info is written only when runtime data entry 283 does not contain this
                ' marker, and only for fields that are not empty; a missing DocumentInfo skips
                ' every field.
                If Not galvolin.common.ramain.RARuntime.Instance.RADat(283).Contains("#309AK") Then
                    If Not String.IsNullOrEmpty(Me.DocumentInfo?.Author) Then CheckForError(PXCProLib.PXCp_SetDocumentInfoW(pdfHandle, PXCProLib.PXC_StdInfoField.InfoField_Author, Me.DocumentInfo.Author))
                    If Not String.IsNullOrEmpty(Me.DocumentInfo?.Creator) Then CheckForError(PXCProLib.PXCp_SetDocumentInfoW(pdfHandle, PXCProLib.PXC_StdInfoField.InfoField_Creator, Me.DocumentInfo.Creator))
                    If Not String.IsNullOrEmpty(Me.DocumentInfo?.KeyWords) Then CheckForError(PXCProLib.PXCp_SetDocumentInfoW(pdfHandle, PXCProLib.PXC_StdInfoField.InfoField_Keywords, Me.DocumentInfo.KeyWords))
                    If Not String.IsNullOrEmpty(Me.DocumentInfo?.Subject) Then CheckForError(PXCProLib.PXCp_SetDocumentInfoW(pdfHandle, PXCProLib.PXC_StdInfoField.InfoField_Subject, Me.DocumentInfo.Subject))
                    If Not String.IsNullOrEmpty(Me.DocumentInfo?.Title) Then CheckForError(PXCProLib.PXCp_SetDocumentInfoW(pdfHandle, PXCProLib.PXC_StdInfoField.InfoField_Title, Me.DocumentInfo.Title))
                End If

            Catch ex As Exception
                Helper.ErrorMessage(ex, True)
            End Try

            Try
                Dim vers As PXCProLib.PXC_SpecVersion = PXCProLib.PXC_SpecVersion.SpecVersion15

                ' Maps the requested specification to a native version. For example,
                ' PDF999Opti_1_4 writes as 1.4 and PDFA_1_4 as 1.6. PDF1_0, PDFA_1B_0 and unlisted
                ' values keep the starting value of 1.5.
                Select Case m_PDFVersion
                    Case contracts.PDFSpecification.DefaultPDFVersion, contracts.PDFSpecification.PDF1_6Opti_1_4, contracts.PDFSpecification.PDFA_1_4
                        vers = PXCProLib.PXC_SpecVersion.SpecVersion16
                    Case contracts.PDFSpecification.PDF1_3
                        vers = PXCProLib.PXC_SpecVersion.SpecVersion13
                        'PDF-Version Erhöhung von PDF13 auf PDF14 bei Optimierung
                        'Damit Optimierungsalternative bei bereits gewählter PDFv13 anwendbar
                    Case contracts.PDFSpecification.PDF1_4, contracts.PDFSpecification.PDF999Opti_1_4
                        vers = PXCProLib.PXC_SpecVersion.SpecVersion14
                    Case contracts.PDFSpecification.PDF1_5
                        vers = PXCProLib.PXC_SpecVersion.SpecVersion15
                    Case contracts.PDFSpecification.PDF1_0
                    Case contracts.PDFSpecification.PDFA_1B_0
                End Select

                Try
                    mMain.clsDebug.Monitor("Save", "SetSpecVersion")
                    CheckForError(PXCProLib.PXCp_SetSpecVersion(pdfHandle, vers))
                Catch ex As Exception
                    Helper.ErrorMessage(ex, True)
                End Try

                mMain.clsDebug.Monitor("Save", "WriteDocumentW")

                ' Overwrites the file at the given path.
                result = PXCProLib.PXCp_WriteDocumentW(pdfHandle, FileNameToMerge, PXCProLib.PXCp_CreationDisposition.PXCp_CreationDisposition_Overwrite, 1)
                mMain.clsDebug.Monitor("Save", "WriteDocumentW", "OK")
            Catch ex As Exception
                Helper.ErrorMessage(ex, True)
            End Try

            ' Stays 0 when an exception is thrown before the write returns.
            Return result

        End Function

        ''' <summary>
        ''' Passes only when the runtime's file check returns a non-zero value; an exception is
        ''' logged and the document counts as missing.
        ''' </summary>
        Protected Overridable Function checkFileToMerge(doc As MergeDocument) As Boolean
            Dim fileEx As Boolean = False
            Try
                fileEx = galvolin.common.ramain.RARuntime.Instance.RAFileExist(doc.FileName) <> 0
            Catch ex As Exception
                Helper.ErrorMessage(ex, True)
            End Try
            Return fileEx
        End Function

#Region "Eigene Bookmarks-Repräsentation"
        ''' <summary>
        ''' In-memory copy of a source document's outline. The object built from a document handle
        ''' is a root with no text, and its Children hold the top-level entries. Page numbers are
        ''' relative to the source document.
        ''' </summary>
        Private Class Bookmark

            Public Property Text As String
            Public Property BookmarkColorInt As Integer
            Public Property PageNumber As Integer
            Public Property Children As LinkedList(Of Bookmark)

            ''' <summary>
            ''' Leaves Children as Nothing, so InsertBookmarks adds only the heading for the
            ''' document.
            ''' </summary>
            Public Sub New()
                'Leerer Konstruktor, damit via INIT geht:
            End Sub

            ''' <summary>
            ''' Reads the whole outline tree of an open document.
            ''' </summary>
            Public Sub New(ByVal handle As IntPtr)
                GetBookmarks(handle)
            End Sub

            ''' <summary>
            ''' Reads one entry, then, through GetBookmarks, the chain of its children, recursing
            ''' for each level of nesting.
            ''' </summary>
            Private Sub New(ByVal handle As IntPtr, ByVal bmItem As IntPtr)
                GetBookmarkInfo(handle, bmItem)

                Dim childRoot As IntPtr = IntPtr.Zero
                PXCProLib.PXCp_BMGetItem(handle, bmItem, PXCProLib.PXCp_OutlinePos.PBM_CHILD, childRoot)
                If childRoot <> IntPtr.Zero Then
                    GetBookmarks(handle, childRoot)
                End If
            End Sub

            ''' <summary>
            ''' Uses a two-call pattern: the first call reports the title length, then a buffer of
            ''' that many characters is allocated in unmanaged memory and a second call fills it.
            ''' The title is copied to Text and the buffer is freed.
            ''' </summary>
            Private Sub GetBookmarkInfo(pDocument As IntPtr, ByVal bmItem As IntPtr)
                'Proceed only if bmItem is valid
                If Not bmItem = IntPtr.Zero Then
                    'Structure used to setup bookmark attributes
                    Dim pxcpBMInfo As New PXCProLib.PXCp_BMInfo
                    ' The native call needs the structure size set to its marshalled size.
                    pxcpBMInfo.cbSize = Marshal.SizeOf(pxcpBMInfo)
                    pxcpBMInfo.Mask = 98

                    'Get bookmark text info
                    If Environment.Is64BitProcess Then
                        ' On 64-bit processes the first call's result is not checked.
                        PXCProLib.PXCp_BMGetItemInfo(pDocument, bmItem, pxcpBMInfo)
                    Else
                        CheckForError(PXCProLib.PXCp_BMGetItemInfo(pDocument, bmItem, pxcpBMInfo))
                    End If
                    If pxcpBMInfo.LengthOfTitle > 0 Then
                        ' The dummy characters only size the buffer; the second call overwrites
                        ' them.
                        Dim temp As New String("X"c, pxcpBMInfo.LengthOfTitle) 'Fill string with dummy data ("X").
                        pxcpBMInfo.TitleW = Marshal.StringToHGlobalUni(temp)
                        CheckForError(PXCProLib.PXCp_BMGetItemInfo(pDocument, bmItem, pxcpBMInfo))
                    End If
                    If Not pxcpBMInfo.TitleW.Equals(IntPtr.Zero) Then
                        'Convert bookmark title from unmanaged
                        Me.Text = Marshal.PtrToStringUni(pxcpBMInfo.TitleW, pxcpBMInfo.LengthOfTitle)
                        ' Freed right after the copy, since the buffer was allocated here with
                        ' StringToHGlobalUni.
                        Marshal.FreeHGlobal(pxcpBMInfo.TitleW)
                    End If

                    ' Page number and color are copied even when there is no title; for a zero
                    ' item nothing is set.
                    Me.PageNumber = pxcpBMInfo.Destination.PageNumber
                    Me.BookmarkColorInt = pxcpBMInfo.Color
                End If
            End Sub

            Public Sub GetBookmarks(ByVal handle As IntPtr)
                Dim bmRoot As IntPtr = IntPtr.Zero
                'Get root bookmark item
                If Environment.Is64BitProcess Then
                    Dim x = New PXCProLib.PDFError
                    ' On 64-bit, the tree is read only when the root lookup reports success.
                    If x.IS_DS_SUCCESSFUL(PXCProLib.PXCp_GetRootBMItem(handle, bmRoot)) Then
                        GetBookmarks(handle, bmRoot)
                    End If
                Else
                    ' On 32-bit, the root lookup's result is ignored and the tree is read from
                    ' whatever pointer comes back.
                    PXCProLib.PXCp_GetRootBMItem(handle, bmRoot)
                    GetBookmarks(handle, bmRoot)
                End If
            End Sub

            ''' <summary>
            ''' Builds Children from the given item and every following sibling reached through
            ''' PBM_NEXT, ending when the library returns a zero pointer.
            ''' </summary>
            Private Sub GetBookmarks(ByVal handle As IntPtr, ByVal bmItem As IntPtr)
                Me.Children = New LinkedList(Of Bookmark)

                Dim newbm = New Bookmark(handle, bmItem)
                ' The first item in the chain is kept only when it has text.
                If Not String.IsNullOrEmpty(newbm.Text) Then
                    Children.AddLast(newbm)
                End If

                Dim nextPtr As IntPtr = bmItem
                Do
                    Dim tempPtr As IntPtr = IntPtr.Zero
                    PXCProLib.PXCp_BMGetItem(handle, nextPtr, PXCProLib.PXCp_OutlinePos.PBM_NEXT, tempPtr)
                    If tempPtr = IntPtr.Zero Then
                        Exit Do
                    End If
                    newbm = New Bookmark(handle, tempPtr)
                    ' Siblings are kept when they have text or have children of their own.
                    If Not newbm.Children Is Nothing Or Not String.IsNullOrEmpty(newbm.Text) Then
                        Children.AddLast(newbm)
                    End If
                    nextPtr = tempPtr
                Loop

                ' An empty list becomes Nothing, so callers check Children against Nothing.
                If Children.Count = 0 Then
                    Children = Nothing

                End If
            End Sub

            ''' <summary>
            ''' Inserts one bookmark under the given parent, or at top level for a zero parent,
            ''' pointing at a page in the merged document; returns the new handle.
            ''' </summary>
            Public Shared Function InsertBookmark(pdfHandle As IntPtr,
                                                  bmParentBookmarkHandle As IntPtr,
                                                  Bookmark_title As String,
                                                  Bookmark_page As Integer,
                                                  Optional Bookmark_Color As Integer = 0) As IntPtr
                Dim bmHandle As IntPtr = IntPtr.Zero

                Dim pxcpBMInfo As New PXCProLib.PXCp_BMInfo
                pxcpBMInfo.cbSize = PXCp_BMInfo_Size
                pxcpBMInfo.Mask = 118

                Dim dest As New PXCProLib.PXCp_BMDestination

                ' The bookmark goes to a page with no position or zoom, so the coordinate fields
                ' are zero.
                dest.DestType = PXCProLib.PXC_OutlineDestination.Dest_Page
                'nur bei pageview xyz
                dest.Left = 0
                dest.Top = 0
                dest.Right = 0
                dest.Bottom = 0
                dest.Zoom = 0.0
                dest.PageNumber = Bookmark_page
                pxcpBMInfo.bOpen = 0
                pxcpBMInfo.Style = PXCProLib.PXC_OutlineStyle.OutlineStyle_Normal
                pxcpBMInfo.Color = Bookmark_Color

                pxcpBMInfo.Destination = dest


                ' A Nothing title sends no string. For any other title, even an empty one, mask
                ' bit 2 is added and the text is copied to unmanaged memory.
                If Bookmark_title Is Nothing Then
                    pxcpBMInfo.TitleW = IntPtr.Zero
                    pxcpBMInfo.LengthOfTitle = 0
                Else
                    pxcpBMInfo.Mask = pxcpBMInfo.Mask Or 2
                    pxcpBMInfo.TitleW = Marshal.StringToHGlobalUni(Bookmark_title)
                    pxcpBMInfo.LengthOfTitle = Bookmark_title.Length
                End If
                ' On 64-bit the insert result is not checked, so a failed insert returns a zero
                ' handle instead of throwing.
                Try
                    If Environment.Is64BitProcess Then

                        PXCProLib.PXCp_BMInsertItem(pdfHandle, bmParentBookmarkHandle, 6, bmHandle, pxcpBMInfo)
                    Else
                        CheckForError(PXCProLib.PXCp_BMInsertItem(pdfHandle, bmParentBookmarkHandle, 6, bmHandle, pxcpBMInfo))
                    End If
                Finally
                    ' The unmanaged title copy is freed whether or not the insert succeeds.
                    If Not pxcpBMInfo.TitleW.Equals(IntPtr.Zero) Then
                        Marshal.FreeHGlobal(pxcpBMInfo.TitleW)
                    End If
                End Try

                Return bmHandle
            End Function

            ''' <summary>
            ''' Uses this bookmark's own color.
            ''' </summary>
            Public Function InsertBookmarks(pdfHandle As IntPtr,
                                            parentBookmarkHandle As IntPtr,
                                            startPage As Integer,
                                            relativeBookmarkPage As Integer,
                                            bookmarkTitle As String) As IntPtr
                Return InsertBookmarks(pdfHandle, parentBookmarkHandle, startPage, relativeBookmarkPage, bookmarkTitle, BookmarkColorInt)
            End Function

            ''' <summary>
            ''' Inserts this node (when it has a title) and then its subtree. Children are placed
            ''' under the new bookmark, or under the given parent when no heading was inserted, each
            ''' at startPage plus its own relative page.
            ''' </summary>
            Public Function InsertBookmarks(pdfHandle As IntPtr,
                                            parentBookmarkHandle As IntPtr,
                                            startPage As Integer,
                                            relativeBookmarkPage As Integer,
                                            bookmarkTitle As String,
                                            ByVal bmColor As Integer) As IntPtr
                Try
                    Dim result As IntPtr = parentBookmarkHandle

                    '27.5.2015: 7.9.12 - Manche Programme setzen kein Kommentarbookmark.
                    'dann eine leere Bookmark-Überschrift
                    If bookmarkTitle IsNot Nothing Then
                        If Not bookmarkTitle.Length.Equals(0) Then
                            'Normaler Fall:
                            If bmColor = 0 Then bmColor = BookmarkColorInt
                            If BookmarkColorInt = 0 Then BookmarkColorInt = bmColor
                            ' Page example: a source starting at merged page 5 with relative page
                            ' 2 gives target page 7.
                            result = InsertBookmark(pdfHandle, parentBookmarkHandle, bookmarkTitle, startPage + relativeBookmarkPage, bmColor)
                        End If
                    End If

                    Dim firstChild As IntPtr = IntPtr.Zero
                    If Not Me.Children Is Nothing Then

                        For Each book As Bookmark In Me.Children
                            ' Each child gets the same startPage offset and recurses into its own
                            ' children.
                            Dim newBmItem = book.InsertBookmarks(pdfHandle,
                                                                 result,
                                                                 startPage,
                                                                 book.PageNumber,
                                                                 book.Text, book.BookmarkColorInt)
                            If firstChild = IntPtr.Zero Then
                                firstChild = newBmItem
                            End If
                        Next
                    End If

                    'Fallback für Fehler mittels Standardkommentar
                    If result = IntPtr.Zero Then
                        ' With no heading and a zero parent, the first inserted child becomes the
                        ' result, so callers still get a handle to nest later documents under.
                        result = firstChild

                    End If

                    Return result
                Catch ex As Exception
                    Throw
                End Try
            End Function

        End Class
#End Region

        ''' <summary>
        ''' Holds one source file while it is merged: its native handle (until Release), its page
        ''' count, and its outline. Initialize must be called before any other member.
        ''' </summary>
        Private Class ExistingPDFDocument

            Public Property Path As String
            Private _handle As IntPtr
            ''' <summary>
            ''' The document this source came from; its comment, color and IsChild flag drive
            ''' bookmark creation in Merge.
            ''' </summary>
            Private _mergeDocument As MergeDocument = Nothing
            Private _Bookmark As Bookmark
            ''' <summary>
            ''' Cached path of the file actually opened; after a conversion it is the temp file.
            ''' </summary>
            Private _sFilename As String = String.Empty
            ''' <summary>
            ''' Wrapper for the converted temp file; it is marked to delete its file on release and
            ''' is disposed in Release.
            ''' </summary>
            Private _mdTemp As MergeDocument = Nothing

            Public Property MergeDocument() As MergeDocument
                Get
                    Return _mergeDocument
                End Get
                Set(ByVal value As MergeDocument)
                    _mergeDocument = value
                    If _Bookmark IsNot Nothing Then
                        ' Swaps the red and blue channels when packing the color. For example,
                        ' pure red (A 255, R 255) becomes &HFF0000FF. Setting the value before
                        ' Initialize changes no bookmark; the value must not be Nothing.
                        Dim col As System.Drawing.Color = System.Drawing.Color.FromArgb(value.BookmarkColor.A, value.BookmarkColor.B, value.BookmarkColor.G, value.BookmarkColor.R)
                        _Bookmark.BookmarkColorInt = col.ToArgb()
                    End If
                End Set
            End Property

            Public Property PageCount As Integer

            Public Sub New()
            End Sub

            ''' <summary>
            ''' Opens the file and loads its outline; throws RAOutputException when reading fails.
            ''' </summary>
            Public Sub Initialize(path As String, includeExistingBookmarks As Boolean)
                Me.Path = path


                Me.init(includeExistingBookmarks)

            End Sub

            ''' <summary>
            ''' Prefers the name of the file actually opened, then the merge document's file name.
            ''' </summary>
            Public ReadOnly Property Filename As String
                Get
                    If Not String.IsNullOrEmpty(_sFilename) Then
                        Return _sFilename
                    ElseIf Me.MergeDocument IsNot Nothing Then
                        Return Me.MergeDocument.FileName
                    Else
                        Return String.Empty
                    End If
                End Get
            End Property

            ''' <summary>
            ''' Copies every page in a single range. For example, PageCount 4 gives StartPage 0 and
            ''' EndPage 3. The handle must still be open, so this must run before Release.
            ''' </summary>
            Public Sub InsertPagesInto(destinationPDFHandle As IntPtr)
                'Bookmarks immer anpassen und nicht überschreiben,
                'weil der Item-Append-Eintrag auch die Datei neu einlesen würde:


                Dim range(0) As PXCProLib.PXCp_CopyPageRange
                range(0).StartPage = 0
                range(0).EndPage = PageCount - 1
                range(0).InsertBefore = -1
                CheckForError(PXCProLib.PXCp_InsertPagesTo(_handle, destinationPDFHandle, range, 1, 0))

            End Sub

            Public Sub Release()

                ' Resetting the handle to zero means a second Release does nothing.
                If _handle <> IntPtr.Zero Then
                    CheckForError(PXCProLib.PXCp_Release(_handle))
                    _handle = IntPtr.Zero
                End If
                ' Disposing the wrapper created for a converted temp file; it was marked to delete
                ' that file on release.
                If _mdTemp IsNot Nothing Then
                    CType(_mdTemp, IDisposable).Dispose()
                    _mdTemp = Nothing
                End If
            End Sub

            ''' <summary>
            ''' Opens the source and reads its page count. When the count is not positive, it
            ''' retries through a print-based conversion. The outline is then read from whichever
            ''' handle is open.
            ''' </summary>
            Private Sub init(inclBookmark As Boolean)
                Try
                    _sFilename = Me.Path   'Name Zwischenspeichern, da versteckter Zugriff auf die Datei stattfindet
                    'Datei zunächst einlesen, dabei kann schon Gefahr bestehen, 
                    'dass eine unreparierbare Datei eingelesen wird:

                    CheckForError(PXCProLib.PXCp_Initialize(_handle, LICENSE_KEY, COMPANY))
                    CheckForError(PXCProLib.PXCp_ReadDocumentW(_handle, Me.Path, 0))

                    'Anzahl der Seiten ermitteln
                    Dim c As Integer = 0
                    CheckForError(PXCProLib.PXCp_GetPagesCount(_handle, c))
                    Me.PageCount = c
                    ' A source the library reads as having no pages gets one attempt at conversion
                    ' before it is given up on.
                    If c <= 0 Then


                        initEx()

                    End If

                    ' Without bookmarks an empty tree is still built, so InsertBookmarks can add
                    ' the document heading.
                    If inclBookmark Then
                        _Bookmark = New Bookmark(_handle)
                    Else
                        _Bookmark = New Bookmark()
                    End If
                Catch ex As Exception
                    ' The handle is released before the error is wrapped, so a failed open leaves
                    ' no native handle behind.
                    Release()
                    Throw New contracts.Exceptions.RAOutputException($"Fehler beim Einlesen der PDF-Datei {Me.Path}", ex)
                End Try
            End Sub

            ''' <summary>
            ''' Re-prints the source into a temp file and reopens that file in place of the
            ''' original. Errors are only logged, and PageCount keeps its earlier value, so
            ''' AddAllPages skips the document when it is still empty.
            ''' </summary>
            Private Sub initEx()
                'sometimes we are unable to read a file that pdfsharp can and creates an invalid pdf that cant be merged
                mMain.clsDebug.Monitor("ExistingPDFDocument", "can't handle pdf, trying to convert...")
                Try


                    ' Returns Nothing when the source has no pages, which leads to the else branch
                    ' below.
                    Dim tmpf As String = PDFDocumentsMerge.CreateNewPdfFromPdf(Me.Path)
                    If Not String.IsNullOrEmpty(tmpf) AndAlso IO.File.Exists(tmpf) Then
                        ' The original handle must be released before _handle is reused for the
                        ' converted file.
                        Me.Release()
                        'reinit...
                        _sFilename = tmpf
                        ' Wrapping the temp file lets Release dispose it along with the handle.
                        _mdTemp = New MergeDocument(tmpf)
                        _mdTemp.DeleteFileOnRelease = True

                        'Datei zunächst einlesen, dabei kann schon Gefahr bestehen, dass eine unreparierbare Datei eingelesen wird:
                        CheckForError(PXCProLib.PXCp_Initialize(_handle, LICENSE_KEY, COMPANY))
                        CheckForError(PXCProLib.PXCp_ReadDocumentW(_handle, tmpf, 0))

                        'Anzahl der Seiten ermitteln
                        Dim c As Integer = 0
                        CheckForError(PXCProLib.PXCp_GetPagesCount(_handle, c))
                        Me.PageCount = c
                        mMain.clsDebug.Monitor("ExistingPDFDocument", $"after conversion, the pdf has {c} pages:-)")
                    Else
                        mMain.clsDebug.Monitor("ExistingPDFDocument", "the conversion failed somehow:-(  pdf has no pages")

                    End If
                Catch ex As Exception
                    Helper.ErrorMessage(ex, True)
                End Try
            End Sub

            'Das aktuelle Bookmark Einfügen und/oder alle Kinder einfügen
            Public Function InsertBookmarks(pdfHandle As IntPtr,
                                            parentBookmarkHandle As IntPtr,
                                            startPage As Integer,
                                            bookmarkTitle As String) As IntPtr

                ' Color.Empty packs to 0, so the bookmark tree falls back to its own stored color.
                Return InsertBookmarks(pdfHandle, parentBookmarkHandle, startPage, bookmarkTitle, System.Drawing.Color.Empty)
            End Function

            ''' <summary>
            ''' Swaps the red and blue channels like the MergeDocument setter. The heading is placed
            ''' at relative page 0, the first page of this source in the merged file.
            ''' </summary>
            Public Function InsertBookmarks(pdfHandle As IntPtr,
                                            parentBookmarkHandle As IntPtr,
                                            startPage As Integer,
                                            bookmarkTitle As String, ByVal bmColor As System.Drawing.Color) As IntPtr

                If Not _Bookmark Is Nothing Then
                    Dim col = System.Drawing.Color.FromArgb(bmColor.A, bmColor.B, bmColor.G, bmColor.R)
                    Dim bmColorInt = col.ToArgb
                    Return _Bookmark.InsertBookmarks(pdfHandle, parentBookmarkHandle, startPage, 0, bookmarkTitle, bmColorInt)
                End If
                ' Returned only when Initialize has not built a bookmark tree.
                Return IntPtr.Zero
            End Function

        End Class

    End Class
#End Region

End Class

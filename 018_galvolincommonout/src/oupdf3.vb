' Declares contracts, with no implementation, for working with PDF documents. They cover opening
' and unlocking an existing file, reading and changing page rotation, rendering, text, font and
' image inspection, inserting and removing pages, saving, file attachments, viewer preferences,
' keyed XMP metadata and PDF/A compliance checks. The enums name page modes, page layouts and
' viewer-preference flags. Only ViewerPref is a combinable bit set.
Imports System.Drawing
Imports System.Runtime.InteropServices
Imports galvolin.common.tracing
Imports galvolin.common.contracts
Imports galvolin.common.contracts.Exceptions

Public Interface IPDFAttachments
    Function CreateAttachment() As IFileAttachment
    Function LoadFileAttachments() As IEnumerable(Of IFileAttachment)
    Sub AddFileAttachment(attachment As IFileAttachment)
End Interface

Namespace Annotations
''' <summary>
''' Represents a class that provides pdf - annotations Functinalty.
''' </summary>
Public Interface IPdfAnnotations

    ''' <summary>
    ''' Merges the specified pdf - annotations into the container.
    ''' </summary>
    Sub MergeAnnotations(annotationsContent As String)
End Interface
End Namespace

''' <summary>
''' Combines document lifetime (Open, Close, IsLoaded, Dispose), per-page rotation, rendering and
''' saving in one contract. Page arguments are plain integer indexes.
''' </summary>
Public Interface IExistingPDFFileDocument
    Inherits IDisposable

    Sub Open(ByVal path As String)
    Function IsEncrypted() As Boolean
    Function CheckPassword(ByVal password As String) As Boolean
    Sub Close()
    Function GetPageRotation(ByVal page As Integer) As Integer
    Sub SetPageRotation(ByVal page As Integer, ByVal rotation As Integer)
    Sub Save(ByVal path As String)
    ''' <summary>
    ''' Takes its flag and target types from PFDFilesRenderer's enums, so callers pass the same bit
    ''' values, with rotation in the low two bits, as for that renderer.
    ''' </summary>
    Sub RenderPage(page As Integer, graphics As System.Drawing.Graphics, destinationRectangle As System.Drawing.Rectangle, renderParametersFlags As PFDFilesRenderer.EnumRenderParametersFlags, renderTarget As PFDFilesRenderer.EnumRenderTarget)
    ''' <summary>
    ''' Named for points. PFDFilesRenderer.GetPageSizePoints, by comparison, swaps width and height
    ''' for quarter-turn rotations.
    ''' </summary>
    Function GetPageSizePoints(page As Integer) As Drawing.Size
    ReadOnly Property CountPages() As Integer

    ReadOnly Property IsLoaded() As Boolean

    Function GetBitmap(iPgNr As Integer) As Image
    Function RemoveEncryption(password As String) As Boolean

    Function HasText() As Boolean
    Function ExtractText() As String
    Sub Save(path As String, docInfo As IDocumentInfo, options As FileConversionTypes.IFileConversionPDFOptions)
    Function GetViewerPrefrences() As IPDFViewerPrefrences
    Function HasNonEmbeddedOrType3Fonts() As Boolean
    Function HasAnyEmbeddedFonts() As Boolean
    Function HasImages() As Boolean
    Sub RemovePages(indexes As IEnumerable(Of Integer))
    Function HasDigitalSignature() As Boolean
    ReadOnly Property ThePDFObjectHandle() As Object
    ''' <summary>
    ''' Copies pages iStartPage to iEndPage of another open document in front of page iInsertBefore.
    ''' The flag asks for a bookmark, and the Boolean result reports success.
    ''' </summary>
    Function InsertPages(epfdSource As IExistingPDFFileDocument, iInsertBefore As Integer, iStartPage As Integer, iEndPage As Integer, bInserBookmark As Boolean) As Boolean
    Function SavePageToFile(iPageNr As Integer, sTargetFile As String) As Boolean
End Interface

Public Interface IFileAttachment
    Property FileName As String
    Property IsHidden As Boolean
    Property IsPrintable As Boolean
    Property IsLocked As Boolean
    Property IsContentLocked As Boolean
    Property IsNoView As Boolean
    Property IsNoRotate As Boolean
    Property IsNoZoom As Boolean
    Property IsInvisible As Boolean
    Property IsReadOnly As Boolean
    ''' <summary>
    ''' Places the attachment: a page index plus a location and size in floating-point units.
    ''' </summary>
    Property PlacedOnPage As Integer
    Property Location As Drawing.PointF
    Property Size As Drawing.SizeF
    Property UniqueID As String
    Sub Save(targetDirectory As String)
End Interface

Public Interface IPDFViewerPrefrences
    Inherits IDisposable
    Property PageMode As PageMode
    Property ViewerPref As ViewerPref
    Property PageLayout As PageLayout
End Interface

''' <summary>
''' The values are distinct powers of two, so preferences combine with Or. For example, HideToolbar
''' Or FitWindow gives &amp;H9.
''' </summary>
<Flags()>
Public Enum ViewerPref
    HideToolbar = &H1
    HideMenubar = &H2
    HideWindowUI = &H4
    FitWindow = &H8
    CenterWindow = &H10
    DisplayDocTitle = &H20
End Enum

''' <summary>
''' The values run from 0 (UseNone) to 5 (UseAttachments), and exactly one is chosen, not combined.
''' </summary>
Public Enum PageMode
    UseNone
    UseThumbs
    UseBookmarks
    FullScreen
    UseOC
    UseAttachments
End Enum

''' <summary>
''' Default is bracketed because it is a reserved word in Visual Basic. Its value is 0.
''' </summary>
Public Enum PageLayout
    [Default]
    SinglePage
    OneColumn
    TwoColumnLeft
    TwoColumnRight
    TwoPageLeft
    TwoPageRight
End Enum

''' <summary>
''' Stores and returns raw metadata bytes keyed by a string.
''' </summary>
Public Interface IPDFXmp
    Sub [AddData](key As String, metadataByte As Byte())
    Function [GetData](key As String) As Byte()
End Interface

''' <summary>
''' GetSpecification returns a nullable value, so callers must handle a missing specification. Both
''' members take a password for encrypted source files.
''' </summary>
Public Interface IPdfACompliance
    Function GetSpecification(sourcefile As String, password As String) As PDFSpecification?
    Function GetPdfAValidationErrors(sourcefile As String, password As String, pdfASpecification As PDFSpecification) As IEnumerable(Of String)
End Interface

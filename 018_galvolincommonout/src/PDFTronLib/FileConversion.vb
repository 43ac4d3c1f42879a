' Builds the list of source-to-PDF conversions on offer and converts files to PDF through the
' PDFTron library. The factory's shared constructor fills that list once from runtime data and
' Office settings, and every FileConversion instance returned by CreateInstance reads the same
' shared array. Convert loads the source into a fresh PDFDoc and saves it to the destination
' through the inherited Save, passing this object, which carries the document-info and PDF-option
' properties. PDFTron errors are traced rather than thrown, and success is reported only by
' whether the destination file exists.
Imports pdftron.Common
Imports pdftron.PDF
Imports System.IO
Imports galvolin.common.contracts
Imports galvolin.common.ramain
Imports galvolin.common.out.FileConversionTypes

Namespace PDFTronLib
    Public Class FileConversionFactory
        Implements IFileConversionFactory
#Region "Vars"
        ''' <summary>
        ''' Filled once per process by the shared constructor, so settings changed after the first
        ''' use of the factory are not picked up; it is an empty array, never Nothing, when no pair
        ''' qualifies.
        ''' </summary>
        Friend Shared _SupportedFileTypePairs As FileTypePair()
#End Region
        Shared Sub New()
            Dim _alloweddryrunformats As FileType() = {FileType.ftAdobePDF} 'This are the formats for dryrun allowed.

            ' Pairs keep the order they are added in, and that order carries into the array built
            ' at the end of the constructor.
            Dim lpairs As New LinkedList(Of FileTypePair)()
            'Allow only PDF as a target because PDFTron Library allows only convertion to the Pdf/PdfSnapshot format
            If RARuntime.Instance.RADat(283).Contains("144AK") OrElse RARuntime.Instance.RADat(680).Contains("A") Then
                ' ========== Word ==============
                Select Case RMEnvironment.MSOffice.WordPDFConversionEngine
                    ' Only the Application (Word) engine setting adds pairs here. Any other engine value adds
                    ' none for this family.
                    Case RMEnvironment.MSOffice.PDFConversionEngine.Application
                        ' Word
                        If RMEnvironment.TVSettings.BevorzugteTV = RMEnvironment.TVSettings.Textverarbeitung.MSWord Then
                            ' Word documents are offered only when Word is the preferred word
                            ' processor, while RTF, PapyreDe and ACTT pairs below are added
                            ' whenever the Word engine is Application.
                            lpairs.AddLast(New FileTypePair(FileType.ftWordDoc, FileType.ftAdobePDF))
                        End If
                        ' RTF
                        lpairs.AddLast(New FileTypePair(FileType.ftRtf, FileType.ftAdobePDF))
                        ' PapyreDe
                        lpairs.AddLast(New FileTypePair(FileType.ftPapyreDe, FileType.ftAdobePDF))
                        lpairs.AddLast(New FileTypePair(FileType.ftPapyreDeJCL, FileType.ftAdobePDF))
                        ' ACTT
                        lpairs.AddLast(New FileTypePair(FileType.ftActt, FileType.ftAdobePDF))
                End Select
                ' ========== PowerPoint ============
                Select Case RMEnvironment.MSOffice.PowerPointPDFConversionEngine
                    ' Both PowerPoint formats are offered together or not at all, depending only
                    ' on this engine setting.
                    Case RMEnvironment.MSOffice.PDFConversionEngine.Application
                        ' PPT
                        lpairs.AddLast(New FileTypePair(FileType.ftPowerPoint, FileType.ftAdobePDF))
                        lpairs.AddLast(New FileTypePair(FileType.ftPowerPointz, FileType.ftAdobePDF))
                End Select
                ' ========== Excel ==============
                Select Case RMEnvironment.MSOffice.ExcelPDFConversionEngine
                    ' Excel follows the same rule as PowerPoint: both formats or neither.
                    Case RMEnvironment.MSOffice.PDFConversionEngine.Application
                        ' XLS
                        lpairs.AddLast(New FileTypePair(FileType.ftExcel, FileType.ftAdobePDF))
                        lpairs.AddLast(New FileTypePair(FileType.ftExcelx, FileType.ftAdobePDF))
                End Select
            End If
            ' If the two runtime data checks both fail, nothing was added and the result is an
            ' empty array.
            _SupportedFileTypePairs = lpairs.ToArray()
        End Sub


        Public ReadOnly Property SupportedFileTypePairs As Global.galvolin.common.out.FileConversionTypes.FileTypePair() Implements Global.galvolin.common.out.FileConversionTypes.IFileConversionFactory.SupportedFileTypePairs
            Get
                Return _SupportedFileTypePairs
            End Get
        End Property

        Public Function CreateInstance() As Global.galvolin.common.out.FileConversionTypes.IFileConversion Implements Global.galvolin.common.out.FileConversionTypes.IFileConversionFactory.CreateInstance
            Extensions.Trace(Trace.clsDebug, "CreateInstance", "PDFTronLib.FileConversionFactory")
            ' Each call gives a new instance, so per-conversion settings such as PDFSpecification
            ' are not shared between callers.
            Return New FileConversion
        End Function
    End Class
    Public Class FileConversion
        Inherits PDFTronBased
        Implements IFileConversion, IDocumentInfo, FileConversionTypes.IFileConversionPDFOptions


        Public ReadOnly Property SupportedFileTypePairs As FileTypePair() Implements IFileConversion.SupportedFileTypePairs
            Get
                ' Reading the factory's shared field runs its shared constructor first if it has
                ' not run yet, so instances and the factory always report the same pairs.
                Return FileConversionFactory._SupportedFileTypePairs
            End Get
        End Property

        ''' <summary>
        ''' A PDF has no bit depth or resolution: the PDF specification is taken, then the
        ''' conversion runs as the three-argument overload.
        ''' </summary>
        Public Function Convert(srcfile As String, destfile As String, destConversionType As FileType, bitsPerPixel As Integer, resolution As Single, pdfSpecification As PDFSpecification) As String Implements IFileConversion.Convert
            ' Stored on this instance so the Save call in the three-argument overload sees it
            ' through Me.
            Me.PDFSpecification = pdfSpecification
            Return Convert(srcfile, destfile, destConversionType)
        End Function

        Public Function Convert(srcfile As String, destfile As String, destConversionType As FileType) As String Implements IFileConversion.Convert

            Using doc As PDFDoc = New PDFDoc()
                Try
                    ' If loading fails with a PDFNetException, saving is skipped and the exception
                    ' is caught further down; any other exception type propagates, although Using
                    ' still disposes the document.
                    Global.pdftron.PDF.Convert.ToPdf(doc, srcfile)

                    Try
                        ' Wrapped in Try/Finally so the document is closed even when saving
                        ' throws.
                        Save(doc, Me, Me, destfile)
                    Finally
                        ' The following call performs a quick clean-up and releases
                        ' memory held by PDFDoc and the file handle to enable
                        ' deleting input or output file.
                        Try
                            doc.Close()
                        Catch ex As Exception
                            ' A failing Close is only traced, so it does not replace an exception
                            ' already thrown by Save.
                            Trace.ErrorMessage(ex, True)
                        End Try
                    End Try
                Catch e As PDFNetException
                    Trace.ErrorMessage(e, True)
                End Try
            End Using

            ' Success is judged by the existence of destfile after the attempt, so the caller
            ' receives the path whenever that file is present.
            If IO.File.Exists(destfile) Then Return destfile

            ' Nothing is the only failure signal; the details go to Trace, not to the caller.
            Return Nothing
        End Function

        'Next properties implement IDocumentInfo interface
#Region "Produce info dialog and PDF Specification dialog"
        ''' <summary>
        ''' These option and info properties start at their type defaults until a caller sets them
        ''' before Convert.
        ''' </summary>
        Property EmbedFonts As Boolean Implements FileConversionTypes.IFileConversionPDFOptions.EmbedFonts

        Property PDFSpecification As PDFSpecification Implements FileConversionTypes.IFileConversionPDFOptions.PDFSpecification

        Property DefaultPageOrientation As FileConversionTypes.PageOrientation Implements FileConversionTypes.IFileConversionPDFOptions.DefaultPageOrientation

        Property Author As String Implements IDocumentInfo.Author

        Property Creator As String Implements IDocumentInfo.Creator

        Property KeyWords As String Implements IDocumentInfo.KeyWords

        Property Subject As String Implements IDocumentInfo.Subject

        Property Title As String Implements IDocumentInfo.Title


#End Region
    End Class
End Namespace

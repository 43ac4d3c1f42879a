' Converts an HTML or MHT source into a PDF file with the PDFNet HTML2PDF converter. It also
' provides a factory that reports which source and target type pairs are available. A caller gets
' a converter from HTMLFileConversionFactory.CreateInstance, sets margins, orientation, PDF
' specification and document info, then calls Convert. Convert renders the source onto an A4
' PDFDoc and passes the document and this instance's own metadata and options to the inherited
' Save. It reports success by whether the destination file exists afterwards. The factory's pairs
' are computed once, in its shared constructor, from a runtime setting.
Imports System.Text
Imports pdftron.PDF
Imports pdftron.SDF
Imports pdftron.Common
Imports pdftron.Filters
Imports galvolin.common.xptrace
Imports pdftron.PDF.Annots
Imports System.IO
Imports galvolin.common.contracts
Imports galvolin.common.contracts.Exceptions
Imports galvolin.common.out.FileConversionTypes
Imports galvolin.common.ramain
Imports System.ComponentModel
Imports PDFNetHelper = pdftron.PDF.Convert

Namespace PDFTronLib
  Public Class HTMLFileConversion : Inherits PDFTronBased
    Implements IFileConversion, IDocumentInfo, IFileConversionPDFOptions

#Region "page margins [mm]"
    ''' <summary>
    ''' Margins are whole millimetres, seeded from the environment's printing defaults when an
    ''' instance is created. Convert formats each one as a string, so a MarginTop of 12 becomes
    ''' "12mm".
    ''' </summary>
    Private iMarginTop As Integer = RMEnvironment.PrintingSettings.DefaultPageMarginTop
    Private iMarginBottom As Integer = RMEnvironment.PrintingSettings.DefaultPageMarginBottom
    Private iMarginLeft As Integer = RMEnvironment.PrintingSettings.DefaultPageMarginLeft
    Private iMarginRight As Integer = RMEnvironment.PrintingSettings.DefaultPageMarginRight
#End Region

#Region "margin top"
    Public Property MarginTop() As Integer
      Get
        Return iMarginTop
      End Get
      Set(ByVal value As Integer)
        iMarginTop = value
      End Set
    End Property
#End Region

#Region "margin bottom"
    Public Property MarginBottom() As Integer
      Get
        Return iMarginBottom
      End Get
      Set(ByVal value As Integer)
        iMarginBottom = value
      End Set
    End Property
#End Region

#Region "margin left"
    Public Property MarginLeft() As Integer
      Get
        Return iMarginLeft
      End Get
      Set(ByVal value As Integer)
        iMarginLeft = value
      End Set
    End Property
#End Region

#Region "margin right"
    Public Property MarginRight() As Integer
      Get
        Return iMarginRight
      End Get
      Set(ByVal value As Integer)
        iMarginRight = value
      End Set
    End Property
#End Region

#Region "IFileConversion"

#Region "SupportedFileTypePairs"
    ''' <summary>
    ''' The FileTypePairs supported by this FileConverter
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property SupportedFileTypePairs() As FileTypePair() _
    Implements IFileConversion.SupportedFileTypePairs
      Get
        ' Returns the array held by FileConversionFactory, so every instance reports the same
        ' pairs.
        Return FileConversionFactory._SupportedFileTypePairs
      End Get
    End Property
#End Region
#End Region

#Region "IFileConversion, HardCoded PDF Options (temporary)"
    ''' <summary>
    ''' Stores the requested PDF specification on the instance, where Save later reads it through
    ''' IFileConversionPDFOptions, then delegates to the three-argument overload.
    ''' </summary>
    Public Overloads Function Convert(srcfile As String, destfile As String, destConversionType As FileType, bitsPerPixel As Integer, resolution As Single, pdfSpecification As PDFSpecification) As String Implements IFileConversion.Convert
      Me.PDFSpecification = pdfSpecification
      Return Convert(srcfile, destfile, destConversionType)
    End Function

    Public Overloads Function Convert(ByVal srcfile As String,
                        ByVal destfile As String,
                        ByVal destConversionType As FileType) As String Implements IFileConversion.Convert
      ' The inner Finally closes the document explicitly, and Using disposes it at the end.
      Using objDoc As New PDFDoc()
        Try
          Dim htmlConverter As New HTML2PDF
          ' Paper size is A4 whatever the destination; only orientation and margins vary.
          htmlConverter.SetPaperSize(PrinterMode.PaperSize.e_A4)

          Trace.clsDebug.Trace("Convert", "DefaultPageOrientation=" & DefaultPageOrientation.ToString)
          ' Predefined and Portrait both select portrait. Any other enum value leaves the
          ' converter's default orientation untouched.
          Select Case DefaultPageOrientation
            Case PageOrientation.Predefined
              htmlConverter.SetLandscape(False)
            Case PageOrientation.Landscape
              htmlConverter.SetLandscape(True)
            Case PageOrientation.Portrait
              htmlConverter.SetLandscape(False)
          End Select

          htmlConverter.SetMargins(String.Format("{0}mm", iMarginTop),
                                   String.Format("{0}mm", iMarginBottom),
                                   String.Format("{0}mm", iMarginLeft),
                                   String.Format("{0}mm", iMarginRight))

          ' When the runtime value at index 684 contains the marker "#-34729", the page is
          ' inserted with smart shrinking disabled and zoom fixed at 1.0. Otherwise the
          ' converter's default page settings apply.
          If (galvolin.common.ramain.RARuntime.Instance.RADat(684).Contains("#-34729") = False) Then
            htmlConverter.InsertFromURL(srcfile)
          Else
            Dim htmlSettings As New HTML2PDF.WebPageSettings
            htmlSettings.SetSmartShrinking(False)
            htmlSettings.SetZoom(1.0)
            htmlConverter.InsertFromURL(srcfile, htmlSettings)
          End If

          'Überprüfen ob die Konvertierung erfolgreich funktioniert hat
          Try
            ' A False result from Convert becomes an exception carrying the HTTP error code and
            ' the converter log, so Save is skipped and this call writes no PDF.
            If (htmlConverter.Convert(objDoc) = False) Then Throw New RAOutputException(String.Format("Fehler beim Konvertieren einer HTML-Datei: HTTP Code={0} '{1}'", htmlConverter.GetHTTPErrorCode(), htmlConverter.GetLog()))
            ' Save receives this instance twice, once as document info (author, title and so on)
            ' and once as PDF options. Those properties must therefore be set before Convert is
            ' called.
            Save(objDoc, CType(Me, IDocumentInfo), CType(Me, IFileConversionPDFOptions), destfile)
          Finally
            ' Close errors are traced rather than thrown, so they cannot replace an exception
            ' raised by the conversion or the save.
            Try
              objDoc.Close()
            Catch ex As Exception
              Trace.ErrorMessage(ex, True)
            End Try
          End Try
        Catch ex As PDFNetException
          ' PDFNet errors are traced and swallowed, so the caller learns the outcome only through
          ' the file existence check below.
          Trace.ErrorMessage(ex, True)
        End Try
      End Using

      ' Returns the destination path when the file is present, otherwise Nothing.
      If IO.File.Exists(destfile) Then Return destfile
      Return Nothing
    End Function
#End Region
#Region "EmbedFonts"
    Public Property EmbedFonts As Boolean Implements IFileConversionPDFOptions.EmbedFonts
#End Region
#Region "PDFSpecification"
    Public Property PDFSpecification As PDFSpecification Implements IFileConversionPDFOptions.PDFSpecification
#End Region
#Region "DefaultPageOrientation"
    Public Property DefaultPageOrientation As PageOrientation Implements IFileConversionPDFOptions.DefaultPageOrientation
#End Region
#Region "Author"
    Public Property Author As String Implements IDocumentInfo.Author
#End Region
#Region "Creator"
    Public Property Creator As String Implements IDocumentInfo.Creator
#End Region
#Region "KeyWords"
    Public Property KeyWords As String Implements IDocumentInfo.KeyWords
#End Region
#Region "Subject"
    Public Property Subject As String Implements IDocumentInfo.Subject
#End Region
#Region "Title"
    Public Property Title As String Implements IDocumentInfo.Title
#End Region
  End Class
#Region "IFileConversionFactory"

#Region "HTMLFileConversionFactory"
  Public Class HTMLFileConversionFactory : Implements IFileConversionFactory

#Region "SupportedFileTypePairs"
    Friend Shared _SupportedFileTypePairs As FileTypePair()
    ''' <summary>
    ''' Runs once, before the factory type is first used. If the runtime value at index 661 contains
    ''' none of "MM", "MET" or "VIS", the sources are HTML and MHT. Otherwise the source list is
    ''' empty and no pair is offered.
    ''' </summary>
    Shared Sub New()
      Dim srcfiletypes() As FileType = Nothing
      If (galvolin.common.ramain.RARuntime.Instance.RADat(661).Contains("MM") = False _
      AndAlso galvolin.common.ramain.RARuntime.Instance.RADat(661).Contains("MET") = False _
      AndAlso galvolin.common.ramain.RARuntime.Instance.RADat(661).Contains("VIS") = False) Then
        srcfiletypes = {FileType.HTML, FileType.MHT}
      Else
        srcfiletypes = {}
      End If

      Dim destfiletypes() As FileType = {FileType.PDF}
      ' Builds the cross product of sources and targets. Two sources and one target give HTML→PDF
      ' and MHT→PDF, two pairs; no sources give an empty array, not Nothing.
      Dim lst As New LinkedList(Of FileTypePair)
      ' Alle Src FileTypes
      For Each srcfiletype In srcfiletypes
        ' Alle Dest FileTypes
        For Each destfiletype In destfiletypes
          lst.AddLast(New FileTypePair(srcfiletype, destfiletype))
        Next
      Next
      _SupportedFileTypePairs = lst.ToArray
    End Sub
    ''' <summary>
    ''' The FileTypePairs supported by this FileConverter
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property SupportedFileTypePairs() As FileTypePair() _
    Implements IFileConversionFactory.SupportedFileTypePairs
      Get
        Return _SupportedFileTypePairs
      End Get
    End Property
#End Region

    ''' <summary>
    ''' Returns a new ready-to-use instance of the interfaced File Conversion utility.
    ''' </summary>
    ''' <remarks>The class created and returned by this factory method should not be shared and, therefore,
    ''' should not require any special concurrency considerations as to resource sharing or locking.</remarks>
    Public Function CreateInstance() As IFileConversion Implements IFileConversionFactory.CreateInstance
      Trace.clsDebug.Trace("CreateInstance", "PDFTronLib.HTMLFileConversionFactory")
      ' Each call returns a fresh converter, so margins and options set on one instance do not
      ' affect others.
      Return New HTMLFileConversion
    End Function
  End Class
#End Region
#End Region
End Namespace

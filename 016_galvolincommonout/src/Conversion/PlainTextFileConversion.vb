' Turns a text file into PDF or TIFF pages by printing it through a PrintDocument whose print
' controller writes the chosen output file. Convert picks ConvertToPDF or ConvertToTIFF by
' destination type. Each of those builds its controller and hands it to _Convert, which sets the
' orientation, reads the text with a detected encoding and passes it to a fresh StringToPDFIntern.
' That inner class keeps the unprinted rest of the text between PrintPage callbacks and cuts one
' page per callback until nothing is left. It raises progress events that the outer class
' re-raises as its own, and the factory creates converters and reports the text-to-PDF and
' text-to-TIFF pairs.
Imports System.Drawing.Printing
Imports System.IO
Imports galvolin.common.contracts
Imports galvolin.common.out.Printing.PrintController
Imports System.Drawing
Imports galvolin.common.ramain
Imports System.Text

Namespace Conversion

    ''' <summary>
    ''' Konvertiert Textdateien in Adobe-PDF- oder TIFF-Dateien.
    ''' </summary>
    Public Class PlainTextFileConversion
        Implements FileConversionTypes.IFileConversion
        Implements FileConversionTypes.IFileConversionPDFOptions
        Implements IProgressSupport


        Public Event Progress As EventHandler(Of Progress) Implements IProgressSupport.Progress

        ''' <summary>
        ''' Re-raises the inner printer's progress with this converter as sender, so listeners see
        ''' the public object rather than StringToPDFIntern.
        ''' </summary>
        Private Sub OnProgress(ByVal sender As Object, ByVal e As Progress)
            RaiseEvent Progress(Me, e)
        End Sub


        ''' <summary>
        ''' Prints one text over as many pages as it needs; _remainingText and _pagesCount carry
        ''' state across the PrintPage callbacks of a single Print call.
        ''' </summary>
        Private Class StringToPDFIntern
            Implements IProgressSupport

            Public Event Progress As EventHandler(Of Progress) Implements IProgressSupport.Progress


            ''' <summary>
            ''' Text not yet printed; PrintPage removes from its front what fits on each page, and
            ''' printing ends when it is empty.
            ''' </summary>
            Private _remainingText As String
            ''' <summary>
            ''' Pages printed so far; it drives the progress estimate and is the value _convertText
            ''' returns.
            ''' </summary>
            Public _pagesCount As Integer = 0
            Private _tabStoppsSet As Boolean
            ''' <summary>
            ''' Equals 100/25.4, so a millimetre figure times this factor gives hundredths of an
            ''' inch, the unit Margins uses; for example 20 gives 78.74, which Convert.ToInt32
            ''' rounds to 79.
            ''' </summary>
            Private Const _onePerHundredOfInchFactor As Double = 3.937007874015748
            Private _Margins As Margins


            ''' <summary>
            ''' Prints the text through pc and returns the page count; for null or empty text
            ''' nothing is printed and 0 comes back. _StringFormat must be set up before Print
            ''' because PrintPage reads it.
            ''' </summary>
            Public Function _convertText(ByVal text As String, ByVal pc As PrintController) As Integer
                _remainingText = text
                _Margins = New Margins(System.Convert.ToInt32(PrintingSettings.DefaultPageMarginLeft * _onePerHundredOfInchFactor),
                          System.Convert.ToInt32(PrintingSettings.DefaultPageMarginRight * _onePerHundredOfInchFactor),
                          System.Convert.ToInt32(PrintingSettings.DefaultPageMarginTop * _onePerHundredOfInchFactor),
                          System.Convert.ToInt32(PrintingSettings.DefaultPageMarginBottom * _onePerHundredOfInchFactor))

                If Not String.IsNullOrEmpty(_remainingText) Then

                    Using docToPrint As New PrintDocument
                        ' Handlers are attached before Print and detached after it, so the
                        ' callbacks only run during this call.
                        AddHandler docToPrint.PrintPage, AddressOf PrintPage
                        AddHandler docToPrint.QueryPageSettings, AddressOf QueryPageSettings

                        docToPrint.PrintController = pc

                        _StringFormat = New StringFormat()
                        Try
                            _StringFormat.Trimming = StringTrimming.Word
                            _StringFormat.LineAlignment = StringAlignment.Near
                            ' With word trimming and LineLimit, MeasureString counts only whole
                            ' lines that fit, so a page never ends on a partly visible line;
                            ' MeasureTrailingSpaces keeps spaces at line ends in the character
                            ' count.
                            _StringFormat.FormatFlags = StringFormatFlags.MeasureTrailingSpaces Or
                               StringFormatFlags.LineLimit

                            ' HotkeyPrefix None prints ampersands as they are instead of treating
                            ' them as hotkey markers.
                            _StringFormat.HotkeyPrefix = Drawing.Text.HotkeyPrefix.None

                            ' Set tabs to be 1 centimeter.

                            Dim intTabSizeInHundredsOfAnInch As Integer = System.Convert.ToInt32(10 / 25.4 * 100)
                            ' Twenty equal tab stops of 39 units each (10/25.4*100 = 39.37,
                            ' rounded); each value is the distance from the previous stop.
                            Dim flTabStops(0 To 19) As Single
                            For t As Integer = 0 To flTabStops.Length - 1
                                flTabStops(t) = intTabSizeInHundredsOfAnInch
                            Next
                            _StringFormat.SetTabStops(0, flTabStops)

                            ' Print raises QueryPageSettings and PrintPage once per page until
                            ' PrintPage reports no more pages.
                            docToPrint.Print()
                        Finally
                            ' The format is disposed even if printing throws; the Using block then
                            ' disposes the document.
                            If _StringFormat IsNot Nothing Then
                                _StringFormat.Dispose()
                            End If
                        End Try
                        RemoveHandler docToPrint.QueryPageSettings, AddressOf QueryPageSettings
                        RemoveHandler docToPrint.PrintPage, AddressOf PrintPage
                    End Using
                End If
                Return _pagesCount
            End Function

            Public Property Landscape As Boolean

            ''' <summary>
            ''' Runs before each page, so every page gets the same margins and the orientation set
            ''' through Landscape.
            ''' </summary>
            Private Sub QueryPageSettings(sender As Object, e As QueryPageSettingsEventArgs)
                e.PageSettings.Margins = _Margins
                e.PageSettings.Landscape = Landscape
            End Sub

            ''' <summary>
            ''' Fills one page: MeasureString over the margin box reports how many characters fit,
            ''' exactly that prefix is drawn into the same box, and the rest is kept for the next
            ''' page.
            ''' </summary>
            Private Sub PrintPage(ByVal sender As Object, ByVal e As PrintPageEventArgs)

                If Not String.IsNullOrEmpty(_remainingText) Then

                    Using printFont As New Font(PrintingSettings.DefaultFontName, PrintingSettings.DefaultFontSize)

                        ' Calculate the number of lines per page.
                        Dim charsFitted As Integer = 0
                        Dim linesFilled As Integer = 0

                        e.Graphics.TextRenderingHint = Drawing.Text.TextRenderingHint.AntiAlias

                        ' charsFitted and linesFilled are outputs of MeasureString; only
                        ' charsFitted is used.
                        e.Graphics.MeasureString(_remainingText, printFont, e.MarginBounds.Size, _StringFormat, charsFitted, linesFilled)
                        e.Graphics.DrawString(_remainingText.Substring(0, charsFitted), printFont, Brushes.Black, e.MarginBounds, _StringFormat)
                        _remainingText = _remainingText.Substring(charsFitted)
                    End Using
                    ' More pages follow only while text remains, so the last cut ends the print
                    ' job.
                    e.HasMorePages = Not String.IsNullOrEmpty(_remainingText)
                    If e.HasMorePages Then
                        ' Progress rises toward 100 without reaching it while pages remain: using
                        ' the count before the increment, the first page gives 0, the second 1/6
                        ' (17) and the sixth 5/10 (50).
                        RaiseEvent Progress(Me, New Progress() With {.Maximum = 100, .Value = CInt(_pagesCount / (_pagesCount + 5) * 100)})
                    Else
                        ' The final page reports 100 whatever the page count.
                        RaiseEvent Progress(Me, New Progress() With {.Maximum = 100, .Value = 100})
                    End If

                    ' increase page count 
                    _pagesCount += 1
                Else
                    ' With no text left the page is cancelled instead of printing an empty one.
                    e.Cancel = True
                End If
            End Sub

            ''' <summary>
            ''' Shared by _convertText, which creates and disposes it, and PrintPage, which measures
            ''' and draws with it.
            ''' </summary>
            Private _StringFormat As StringFormat
        End Class

        ''' <summary>
        ''' Konvertiert eine Textdatei in ein Adobe-PDF-Dokument.
        ''' </summary>
        ''' <param name="srcfile">zu konvertierende Textdatei</param>
        ''' <param name="destfile">Adobe-PDF-Zieldatei</param>
        ''' <returns>den Inhalt des Parameters destfile, wenn die Konvertierung erfolgreich war, Nothing sonst</returns>
        Public Function ConvertToPDF(ByVal srcfile As String, ByVal destfile As String) As String
            ' The Return inside Using disposes the controller only after _Convert has printed and
            ' checked the file.
            Using ppc As PDFPrintController = New PDFPrintController(destfile)
                ppc.PDFSpecification = PDFSpecification
                Return _Convert(srcfile, destfile, ppc)
            End Using
        End Function

        ''' <summary>
        ''' Same flow as ConvertToPDF, but with a TIFF controller and without a PDF specification.
        ''' </summary>
        Public Function ConvertToTIFF(ByVal srcfile As String, ByVal destfile As String) As String
            Using tpc As New TiffPrintController(destfile)
                Return _Convert(srcfile, destfile, tpc)
            End Using
        End Function

        ''' <summary>
        ''' Creates a new StringToPDFIntern per call, so remaining text and page counts never carry
        ''' over between conversions. Returns destfile if a file exists there after printing,
        ''' otherwise Nothing; the page count from _convertText is discarded.
        ''' </summary>
        Public Function _Convert(ByVal srcfile As String, ByVal destfile As String, ByVal pc As PrintController) As String
            Dim OnePage As New StringToPDFIntern()
            AddHandler OnePage.Progress, AddressOf OnProgress
            Try
                ' Any orientation other than Landscape prints portrait.
                Select Case DefaultPageOrientation
                    Case FileConversionTypes.PageOrientation.Portrait
                        OnePage.Landscape = False
                    Case FileConversionTypes.PageOrientation.Landscape
                        OnePage.Landscape = True
                    Case Else
                        OnePage.Landscape = False
                End Select

                ' The default encoding is the ANSI code page of the application culture, with '*'
                ' replacing characters that can't be mapped in either direction;
                ' Helper.GetFileTextEncoding receives it, and its result is used to read the file.
                Dim textEncoding As System.Text.Encoding = System.Text.Encoding.GetEncoding(My.Application.Culture.TextInfo.ANSICodePage, New EncoderReplacementFallback("*"), New DecoderReplacementFallback("*"))
                textEncoding = Helper.GetFileTextEncoding(srcfile, textEncoding)
                OnePage._convertText(File.ReadAllText(srcfile, textEncoding), pc)
                If File.Exists(destfile) Then
                    Return destfile
                Else
                    Return Nothing
                End If
            Finally
                RemoveHandler OnePage.Progress, AddressOf OnProgress
            End Try
        End Function

        Public Property DefaultPageOrientation As FileConversionTypes.PageOrientation Implements FileConversionTypes.IFileConversionPDFOptions.DefaultPageOrientation
        Public Property EmbedFonts As Boolean Implements FileConversionTypes.IFileConversionPDFOptions.EmbedFonts
        Public Property PDFSpecification As PDFSpecification Implements FileConversionTypes.IFileConversionPDFOptions.PDFSpecification

        ''' <summary>
        ''' Routes PDF and TIFF to their methods; any other target type throws
        ''' NotImplementedException.
        ''' </summary>
        Public Function Convert(ByVal srcfile As String, ByVal destfile As String, ByVal destConversionType As FileType) As String Implements FileConversionTypes.IFileConversion.Convert
            Select Case destConversionType
                Case FileType.PDF
                    Return ConvertToPDF(srcfile, destfile)
                Case FileType.TIFF
                    Return ConvertToTIFF(srcfile, destfile)
                Case Else
                    Throw New NotImplementedException()
            End Select
        End Function

        Public Function Convert(srcfile As String, destfile As String, destConversionType As FileType,
                                bitsPerPixel As Integer, resolution As Single, pdfSpecification As PDFSpecification) As String Implements FileConversionTypes.IFileConversion.Convert
            Throw New NotImplementedException()
        End Function

        Public ReadOnly Property SupportedFileTypePairs As FileConversionTypes.FileTypePair() Implements FileConversionTypes.IFileConversion.SupportedFileTypePairs
            Get
                Throw New NotImplementedException()
            End Get
        End Property


    End Class

    Friend Class PlainTextFileConversionFactory
        Implements FileConversionTypes.IFileConversionFactory

        ''' <summary>
        ''' Each call returns a new converter with default options.
        ''' </summary>
        Public Function CreateInstance() As FileConversionTypes.IFileConversion Implements FileConversionTypes.IFileConversionFactory.CreateInstance
            Return New PlainTextFileConversion()
        End Function

        ''' <summary>
        ''' Builds a new array on each call, listing TXT to PDF and TXT to TIFF.
        ''' </summary>
        Public ReadOnly Property SupportedFileTypePairs As FileConversionTypes.FileTypePair() Implements FileConversionTypes.IFileConversionFactory.SupportedFileTypePairs
            Get
                Dim fcpdf As New FileConversionTypes.FileTypePair(FileType.TXT, FileType.PDF)
                Dim fctiff As New FileConversionTypes.FileTypePair(FileType.TXT, FileType.TIFF)
                Return New FileConversionTypes.FileTypePair() {fcpdf, fctiff}
            End Get
        End Property


    End Class

End Namespace

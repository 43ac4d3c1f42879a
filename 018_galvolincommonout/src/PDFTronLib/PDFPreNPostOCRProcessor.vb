' Prepares a PDF for text recognition and later merges recognized text back into it, using the
' PDFNet element reader and writer model. The pre step rewrites every page of the input file in
' memory: it drops text and group markers and keeps images, paths, shadings and other elements.
' Forms get the same treatment inside, and the result is saved to a separate file. The post step
' opens a second PDF and pairs its pages by position with the input pages. It writes that file's
' text onto the matching input pages as invisible Helvetica text, skipping its images and paths,
' so the page keeps the input's appearance but gains a text layer. Both steps reopen the input
' path stored at construction, so one instance can run either step, and each call returns the path
' of the file it wrote.
Imports pdftron
Imports pdftron.SDF
Imports pdftron.Filters
Imports pdftron.Common
Imports pdftron.PDF
Imports galvolin.common.out.Logging
Imports galvolin.common.ramain

Namespace PDFTronLib
''' <summary>
''' Holds only the input path; every PDF document, reader and writer is created and disposed inside
''' a single method call.
''' </summary>
Public Class PDFPreNPostOCRProcessor
    Inherits PDFTronBased
    Implements IDisposable

#Region " Class declarations "
    ''' <summary>
    ''' Shared by all instances, so trace output from concurrent instances lands in the same tracer.
    ''' </summary>
    Private Shared _tracer As New Tracer("PDFOCRHelper")
    ''' <summary>
    ''' Set once by the constructor and read by both processing steps; nothing here changes it
    ''' afterwards.
    ''' </summary>
    Private _sInputPDF As String
    Private _pdfDoc As PDFDoc
#End Region

#Region " Class construction "
    ''' <summary>
    ''' Only stores the path; a missing or unreadable file surfaces later, when a processing step
    ''' opens it as a PDFDoc and the exception is logged and rethrown.
    ''' </summary>
    Public Sub New(ByVal sPDFFileForOCR As String)
        _sInputPDF = sPDFFileForOCR
    End Sub
#End Region

#Region " Class properties "
    Public ReadOnly Property ThePDFFileForOCR As String
        Get
            Return _sInputPDF
        End Get
    End Property
#End Region

#Region " Class methods "

    ''' <summary>
    ''' Creates a temporary .pdf target with the "Prepared4OCR_" prefix and delegates to the
    ''' overload that takes an explicit target.
    ''' </summary>
    Public Function preOCRProcessor() As String
        Dim sDestFile As String = General.FileSystem.GetTempFile(".pdf", "Prepared4OCR_")
        Return preOCRProcessor(sDestFile)
    End Function

    ''' <summary>
    ''' Writes a copy of the input in which every page keeps its images, paths, shadings and forms
    ''' but loses its text, and returns sDestFile; on any exception it logs and rethrows, so no
    ''' partial path is returned.
    ''' </summary>
    Public Function preOCRProcessor(ByVal sDestFile As String) As String
        Dim sRet As String = String.Empty

        _tracer.funcIn("Input: {0}", ThePDFFileForOCR)
        Try
            ' PDFNet initalisieren
            Using pdfdocument As PDFDoc = New PDFDoc(Me.ThePDFFileForOCR)
                ' Runs before any page is read so that an encrypted input can be opened with the
                ' default security handler.
                pdfdocument.InitSecurityHandler()
                ' Iterate through pages
                Using writer As ElementWriter = New ElementWriter()
                    Using reader As ElementReader = New ElementReader()
                        Using pi As PageIterator = pdfdocument.GetPageIterator()
                            While pi.HasNext()
                                Dim pg As Page = pi.Current()
                                ' The reader must start on the page before the writer does,
                                ' because replacement mode discards the page's old content stream
                                ' once the writer finishes.
                                reader.Begin(pg)
                                ' Replacement mode means only what processCopyImageOnly writes
                                ' ends up on the page; any element it skips is gone from the saved
                                ' file.
                                writer.Begin(pg, ElementWriter.WriteMode.e_replacement, False)
                                ' Walks the page's elements, recursing into forms, and writes back
                                ' only the kinds it keeps.
                                processCopyImageOnly(pdfdocument, pg, reader, writer)
                                writer.[End]()
                                reader.[End]()

                                ' Without this advance the loop would process the first page
                                ' forever.
                                pi.Next()
                            End While ' while has next

                        End Using ' using(PageIterator pi = doc.GetPageIterator())

                    End Using ' using(elementReader)
                End Using ' using(elementWriter)

                ' Clears any file already at the target path before the document is saved there.
                If IO.File.Exists(sDestFile) Then
                    General.FileSystem.KillFile(sDestFile, False)
                End If
                ' Marks the result's producer with the executing assembly name plus a fixed tag,
                ' so the prepared file can be told apart from the input.
                pdfdocument.GetDocInfo().SetProducer(Reflection.Assembly.GetExecutingAssembly.GetName.Name & "(SELVOLIO preOCRProcessor)")
                ' Removing unused objects drops resources that only the discarded text referred
                ' to; linearized output is written in page order.
                pdfdocument.Save(sDestFile, SDFDoc.SaveOptions.e_remove_unused Or SDFDoc.SaveOptions.e_linearized)
                sRet = sDestFile
            End Using ' using(PDFDoc doc = new PDFDoc(...))
        Catch ex As Exception
            ' The exit trace below is skipped when this path is taken, because the exception is
            ' rethrown before it.
            _tracer.LogError(ex)
            Throw
        End Try
        _tracer.funcOut("Input: {0}, Output: {1}", ThePDFFileForOCR, sRet)
        Return sRet
    End Function

    ''' <summary>
    ''' Creates a temporary .pdf target with the "postOCR_" prefix and delegates to the two-argument
    ''' overload by named arguments.
    ''' </summary>
    Public Function postOCRProcessor(ByVal sOCRResultPDFFile As String) As String
        Dim sDestFile As String = General.FileSystem.GetTempFile(".pdf", "postOCR_")
        Return postOCRProcessor(sOCRResultPDFFile:=sOCRResultPDFFile, sDestFile:=sDestFile)
    End Function

    ''' <summary>
    ''' Produces the input file with the recognized text of sOCRResultPDFFile laid over it
    ''' invisibly, and returns sDestFile; on an exception it logs and rethrows.
    ''' </summary>
    Public Function postOCRProcessor(ByVal sOCRResultPDFFile As String, ByVal sDestFile As String) As String
        Dim sRet As String = String.Empty
        _tracer.funcIn("From OCR: {0}, melted With: {1}", sOCRResultPDFFile, ThePDFFileForOCR)
        Try
            ' The recognition result is first checked through the library-neutral document
            ' wrapper, which is disposed before the PDFNet work begins.
            Using pdfOCR As IExistingPDFFileDocument = GeneralPDFLib.CreateExistingPDFFileDocumentInstance
                pdfOCR.Open(sOCRResultPDFFile)
                ' When the recognition produced no text, the input file is copied unchanged,
                ' overwriting any existing target; the Finally block still writes the exit trace
                ' with the returned path.
                If Not pdfOCR.HasText Then
                    IO.File.Copy(Me.ThePDFFileForOCR, sDestFile, True)
                    sRet = sDestFile
                    Return sRet
                End If
            End Using

            ' The input file, not the prepared file, receives the text, so its original appearance
            ' is kept.
            Using pdfdocument As PDFDoc = New PDFDoc(Me.ThePDFFileForOCR)
                pdfdocument.InitSecurityHandler()
                Using writer As ElementWriter = New ElementWriter()
                    Using bldr As New ElementBuilder
                        Using reader As ElementReader = New ElementReader()
                            Using pi As PageIterator = pdfdocument.GetPageIterator()
                                ' The recognition result is only read; its pages are the source of
                                ' the text elements.
                                Using docOCR As PDFDoc = New PDFDoc(sOCRResultPDFFile)
                                    docOCR.InitSecurityHandler()
                                    Using readerOCR As ElementReader = New ElementReader()
                                        Using piOCR As PageIterator = docOCR.GetPageIterator()
                                            ' Pages are paired by index and the loop stops at the
                                            ' shorter document. For example, 5 input pages and 3
                                            ' result pages give text on input pages 1 to 3, while
                                            ' pages 4 and 5 stay unchanged.
                                            While pi.HasNext() AndAlso piOCR.HasNext
                                                Dim pg As Page = pi.Current()
                                                Dim pgOCR As Page = piOCR.Current()
                                                ' Begin without a write mode keeps the page's
                                                ' existing content and adds the new elements to it,
                                                ' unlike the replacement mode of the pre step.
                                                writer.Begin(pg)
                                                readerOCR.Begin(pgOCR)
                                                ' Copies text, groups and forms from the result page
                                                ' into the input page, with text made invisible;
                                                ' images and paths of the result page are left out.
                                                copyAllExceptImages(pdfdocument, pg, writer, pgOCR, readerOCR, bldr)
                                                readerOCR.[End]()
                                                writer.[End]()
                                                pi.Next()
                                                piOCR.Next()
                                            End While ' while has next
                                        End Using ' using(PageIterator pi = doc.GetPageIterator())
                                    End Using ' using(elementReader)
                                End Using ' Using docOCR
                            End Using ' using(PageIterator pi = doc.GetPageIterator())
                        End Using ' using(elementReader)
                    End Using
                End Using ' using(elementWriter)
                If IO.File.Exists(sDestFile) Then
                    General.FileSystem.KillFile(sDestFile, False)
                End If
                With pdfdocument.GetDocInfo()
                    ' Keeps any keywords the input already had and appends a line with a fixed
                    ' label and the current time in dd.MM.yy HH:mm form, each call adding one more
                    ' line.
                    Dim sKeyWords As String = .GetKeywords.RANoNothing 'Eventuelle Vorgänger Keywords übernehmen
                    sKeyWords &= vbCrLf & "SELVOLIO Pre & Post OCR Processor " & Now.ToString("dd.MM.yy HH:mm") & vbCrLf
                    .SetKeywords(sKeyWords)
                End With

                ' The same save options as the pre step are used, and the file goes to the target
                ' path cleared just above.
                pdfdocument.Save(sDestFile, SDFDoc.SaveOptions.e_remove_unused Or SDFDoc.SaveOptions.e_linearized)
                sRet = sDestFile
            End Using ' using(PDFDoc doc = new PDFDoc(...))
        Catch ex As Exception
            _tracer.LogError(ex)
            Throw
        Finally
            _tracer.funcOut("From OCR: {0}, melted With: {1}, Result: {2}", _
                            sOCRResultPDFFile, _
                            ThePDFFileForOCR, _
                            sRet)
        End Try
        Return sRet
    End Function

    ''' <summary>
    ''' Recursive copy for the pre step: it reads the remaining elements of the current content
    ''' stream from reader and writes back only the kinds it keeps, so the caller's writer must be
    ''' in replacement mode.
    ''' </summary>
    Private Sub processCopyImageOnly(ByVal doc As PDFDoc, ByVal pg As Page, _
                                ByVal reader As ElementReader, ByVal writer As ElementWriter)
        'For alle Elemente in OriginalDoku
        Dim elem As Element
        elem = reader.Next()
        While Not IsNothing(elem)
            'Wenn Element ein Text ist
            Dim eleType As Element.Type = elem.GetType
            Select Case eleType

                ' Text markers, text runs and group begin and end are read but not written, which
                ' removes all text from the stream.
                Case Element.Type.e_text_begin, Element.Type.e_text_end, _
                    Element.Type.e_text, Element.Type.e_text_new_line, _
                    Element.Type.e_group_begin, Element.Type.e_group_end
                    ' Wenn das Element text ist, log ignorieren
                Case Element.Type.e_image, Element.Type.e_inline_image
                    ' Images are written as placed elements, which keeps their position and
                    ' graphics state on the page.
                    writer.WritePlacedElement(elem)
                Case Element.Type.e_path, Element.Type.e_shading
                    ' Wenn das Element ein Pfad oder eine Schattierung ist, übernehmen
                    writer.WriteElement(elem)
                ' The form reference stays in the page, and its own content stream is then
                ' rewritten through a separate writer so that text nested inside the form is
                ' removed as well.
                Case Element.Type.e_form
                    _tracer.LogInfo("form recursiv behandelt")
                    writer.WriteElement(elem)
                    _tracer.LogInfo("Begin form recursion")
                    ' FormBegin switches the shared reader into the form's content; the matching
                    ' End below returns it to the outer stream, so the outer loop continues where
                    ' it stopped.
                    reader.FormBegin()
                    Using annot_writer As ElementWriter = New ElementWriter()
                        Dim FormXObject As Obj = elem.GetXObject()
                        ' Begin on the form's XObject with the second argument True rewrites that
                        ' XObject's own stream, which is the same object the outer writer just
                        ' referenced.
                        annot_writer.Begin(FormXObject, True)
                        processCopyImageOnly(doc, pg, reader, annot_writer)
                        annot_writer.[End]()
                    End Using
                    reader.[End]()
                    _tracer.LogInfo("End form recursion")
                ' Every other element kind is logged and kept unchanged.
                Case Else
                    _tracer.LogInfo("Element {0} ist type {1}", elem.ToString(), eleType.ToString())
                    writer.WriteElement(elem)
            End Select
            elem = reader.Next()

        End While

    End Sub


    ''' <summary>
    ''' Copies the page elements, keeping images and counting them in imgSecNr; the count is ByRef
    ''' so images inside nested forms advance the caller's count too.
    ''' </summary>
    Private Sub processCopyTextFromOCR(ByVal doc As PDFDoc, ByVal pg As Page, _
                                ByVal reader As ElementReader, ByVal writer As ElementWriter, _
                                ByVal eb As PDF.ElementBuilder, ByVal doc_ocr As PDFDoc, _
                                ByVal pg_ocr As Page, ByVal reader_ocr As ElementReader, _
                                ByRef imgSecNr As Integer)
        ' 1.) Alle Elemente außer Images behalten
        ' 2.) Reader.FromBegin -> Text von abgearbeiteter Image Instanz aus OCR-PDF entnehmen und hier einfügen
        'For alle Elemente in OriginalDoku
        Dim elem As Element
        elem = reader.Next()
        While Not IsNothing(elem)
            Dim eleType As Element.Type = elem.GetType
            Select Case eleType

                Case Element.Type.e_image, Element.Type.e_inline_image
                    writer.WritePlacedElement(elem)
                    imgSecNr += 1
                Case Element.Type.e_form

                    ' A runtime configuration value containing the marker "#pdfform#" switches
                    ' form handling to writing the form reference only, without descending into
                    ' its content.
                    If RARuntime.Instance.RADat(684).Contains("#pdfform#") Then
                        _tracer.LogInfo("form nicht recursiv behandelt")
                        writer.WriteElement(elem)
                    Else
                        _tracer.LogInfo("form recursiv behandelt")
                        writer.WriteElement(elem)
                        _tracer.LogInfo("Begin form recursion")
                        reader.FormBegin()
                        Using annot_writer As ElementWriter = New ElementWriter()
                            Dim FormXObject As Obj = elem.GetXObject()
                            annot_writer.Begin(FormXObject, True)
                            ' The recursion passes the same reader and the same ByRef counter, so
                            ' numbering continues across form boundaries.
                            processCopyTextFromOCR(doc, pg, reader, annot_writer, eb, doc_ocr, pg_ocr, reader_ocr, imgSecNr)
                            annot_writer.[End]()
                        End Using
                        reader.[End]()
                        _tracer.LogInfo("End form recursion")
                    End If
                Case Else
                    writer.WriteElement(elem)
            End Select
            elem = reader.Next()

        End While

    End Sub

    ''' <summary>
    ''' Walks fromReader, numbering images from imgSecNr, and copies the text that follows the image
    ''' whose number equals imgSecSearchNr. For example, with imgSecSearchNr 1 the first image moves
    ''' the count from 0 to 1, and the second image matches. Its following text is copied, and the
    ''' count then becomes 2, which ends the loop.
    ''' </summary>
    Private Sub copyTextElement(ByVal toDoc As PDFDoc, ByVal toWriter As ElementWriter, _
                                    ByVal fromReader As ElementReader, _
                                    ByVal eb As PDF.ElementBuilder, ByVal imgSecSearchNr As Integer, _
                                    Optional ByVal imgSecNr As Integer = 0, _
                                    Optional bCopyText As Boolean = False)
        Dim ele As Element
        ele = fromReader.Next()
        ' Stops at the end of the stream, at an element of type e_null, or once the count has
        ' passed the searched number.
        While Not (IsNothing(ele) OrElse ele.GetType = Element.Type.e_null) AndAlso imgSecNr <= imgSecSearchNr
            Dim eleType As Element.Type = ele.GetType
            Select Case eleType
                Case Element.Type.e_image, Element.Type.e_inline_image
                    If imgSecNr = imgSecSearchNr Then
                        Dim bFromBeginIsCalled As Boolean = True
                        'Wir müssen den Text kopieren
                        copyTextElement(toDoc, toWriter, fromReader, eb, bFromBeginIsCalled)
                    End If
                    imgSecNr += 1
                Case Element.Type.e_form
                    'Wenn in der Form auch was zu OCR ist, gelingt das auch:
                    fromReader.FormBegin()
                    ' imgSecNr is passed ByVal here, so images counted inside the form do not
                    ' advance the count of the outer loop.
                    copyTextElement(toDoc, toWriter, fromReader, eb, imgSecSearchNr, imgSecNr, False)
                    fromReader.[End]()
            End Select
            ele = fromReader.Next()
        End While
    End Sub


    ''' <summary>
    ''' Copies text elements from fromReader to toWriter while bCopy is True; the first image or
    ''' form encountered sets bCopy to False through the reference and stops the copy.
    ''' </summary>
    Private Sub copyTextElement(ByVal toDoc As PDFDoc, ByVal toWriter As ElementWriter, _
                                    ByVal fromReader As ElementReader, _
                                    ByVal eb As PDF.ElementBuilder, ByRef bCopy As Boolean)
        'Bis zum nächsten bild oder zur nächsten Form
        Dim ele As Element
        ele = fromReader.Next()
        While Not (IsNothing(ele) OrElse ele.GetType = Element.Type.e_null) AndAlso bCopy
            Dim eleType As Element.Type = ele.GetType
            Select Case eleType
                ' The image or form that ends the copy has already been read, so it is consumed
                ' and not written by either overload.
                Case Element.Type.e_image, Element.Type.e_inline_image, Element.Type.e_form
                    'fini
                    bCopy = False
                    Return
                Case Element.Type.e_text
                    'wenn wir hier fälschlich textBegin/End reinwerfen, können wir die suche nicht erfolgreich machen.
                    'Wir müssen aber/oder keine tokens übernehmen.
                    Dim s As String = ele.GetTextString

                    Dim gs As GState = ele.GetGState
                    Dim orgFont As Font = gs.GetFont
                    Dim destFont As Font

                    ' The target font is the standard Type 1 font whose kind matches the source
                    ' font, created in the target document so the new element does not refer to
                    ' the other document's font resources.
                    destFont = Font.Create(toDoc, CType(orgFont.GetStandardType1FontType, Font.StandardType1Font))

                    Dim newElement As Element
                    newElement = eb.CreateTextRun(s, destFont, gs.GetFontSize)
                    Dim gs1 As GState = newElement.GetGState()
                    ' Passing False keeps the source text render mode, so text copied by this path
                    ' stays visible.
                    copyElementAttributes(ele, newElement, destFont, gs.GetFontSize, False)
                    toWriter.WriteElement(newElement)
                Case Element.Type.e_text_begin
                    Dim gs As GState = ele.GetGState
                    Dim orgFont As Font = gs.GetFont
                    ' A text begin carries font and size only when the source font has an
                    ' underlying object; otherwise a bare text begin is written.
                    If Not IsNothing(orgFont.GetSDFObj) Then
                        Dim destFont As Font
                        destFont = Font.Create(toDoc, CType(orgFont.GetStandardType1FontType, Font.StandardType1Font))
                        Dim newElement As Element
                        newElement = eb.CreateTextBegin(destFont, gs.GetFontSize)
                        toWriter.WriteElement(newElement)
                    Else
                        toWriter.WriteElement(eb.CreateTextBegin)
                    End If
                Case Element.Type.e_text_end
                    toWriter.WriteElement(eb.CreateTextEnd())
                Case Element.Type.e_text_new_line
                    toWriter.WriteElement(eb.CreateTextNewLine())
            End Select
            ele = fromReader.Next()
        End While
    End Sub

    ''' <summary>
    ''' Copies every remaining element of the reader's current stream unchanged, without descending
    ''' into forms.
    ''' </summary>
    Private Sub copyAllElements(ByVal reader As ElementReader, ByVal writer As ElementWriter)
        Dim elem As Element = reader.Next()
        While Not IsNothing(elem)
            writer.WriteElement(elem)
            elem = reader.Next()
        End While
    End Sub

    Private Sub copyAllExceptImages(ByVal toDoc As PDFDoc, ByVal pg As Page, ByVal toWriter As ElementWriter, _
                                    ByVal frompg As Page, ByVal fromReader As ElementReader, _
                                    ByVal eb As PDF.ElementBuilder)
        Dim elementType As Element.Type

        Try
            Dim elem As Element = fromReader.Next()
            While Not IsNothing(elem)
                elementType = elem.GetType
                Select Case elementType
                    ' Paths and images of the result page are read and dropped, leaving only the
                    ' structure that carries the text.
                    Case Element.Type.e_path
                        'didnt find any way to remove paths from pdf
                        'so jumping to next element

                    Case Element.Type.e_image, Element.Type.e_inline_image
                        'skip images
                    Case Element.Type.e_text
                        'wenn wir hier fälschlich textBegin/End reinwerfen, können wir die suche nicht erfolgreich machen.
                        'Wir müssen aber/oder keine tokens übernehmen.
                        Dim s As String = elem.GetTextString

                        Dim gs As GState = elem.GetGState
                        Dim orgFont As Font = gs.GetFont
                        Dim destFont As Font
                        ' Both branches choose Helvetica, so every recreated text run uses a
                        ' standard font that needs no font data from the recognition file.
                        If orgFont.GetStandardType1FontType <> Font.StandardType1Font.e_null Then
                            destFont = Font.Create(toDoc, Font.StandardType1Font.e_helvetica)
                        Else
                            destFont = Font.Create(toDoc, Font.StandardType1Font.e_helvetica)
                        End If
                        Dim newElement As Element
                        newElement = eb.CreateTextRun(s, destFont, gs.GetFontSize)
                        ' The text is set to invisible render mode, so it can be selected and
                        ' searched but draws nothing over the input page.
                        copyElementAttributes(elem, newElement, destFont, gs.GetFontSize, True)
                        toWriter.WriteElement(newElement)
                    Case Element.Type.e_text_begin
                        Dim gs As GState = elem.GetGState
                        Dim orgFont As Font = gs.GetFont
                        ' With a usable source font the text begin carries Helvetica at the source
                        ' size; otherwise a bare text begin is written and copyElementAttributes
                        ' is told to leave the font alone.
                        If Not IsNothing(orgFont.GetSDFObj) Then
                            Dim destFont As Font
                            If orgFont.GetStandardType1FontType <> Font.StandardType1Font.e_null Then
                                destFont = Font.Create(toDoc, Font.StandardType1Font.e_helvetica)
                            Else
                                destFont = Font.Create(toDoc, Font.StandardType1Font.e_helvetica)
                            End If
                            Dim newElement As Element
                            newElement = eb.CreateTextBegin(destFont, gs.GetFontSize)
                            copyElementAttributes(elem, newElement, destFont, gs.GetFontSize, True)
                            toWriter.WriteElement(newElement)
                        Else
                            Dim newElement As Element
                            newElement = eb.CreateTextBegin()
                            copyElementAttributes(elem, newElement, Nothing, 0, True)
                            toWriter.WriteElement(newElement)
                        End If
                    Case Element.Type.e_text_end
                        toWriter.WriteElement(eb.CreateTextEnd)
                    Case Element.Type.e_text_new_line
                        Dim newElement As Element
                        newElement = eb.CreateTextNewLine()
                        copyElementAttributes(elem, newElement, Nothing, 0, True)
                        toWriter.WriteElement(newElement)
                    ' Group begin and end are recreated rather than dropped, so the graphics state
                    ' nesting of the copied text matches the source.
                    Case Element.Type.e_group_begin
                        Dim newElement As Element
                        newElement = eb.CreateGroupBegin()
                        toWriter.WriteElement(newElement)
                    Case Element.Type.e_group_end
                        toWriter.WriteElement(eb.CreateGroupEnd)
                    Case Element.Type.e_form
                        _tracer.LogInfo("form recursiv behandelt")

                        ' The builder makes a new form element from the target page pg and the
                        ' writer writes it into the current output; the nested content of the
                        ' result's form is then written into this new form's XObject.
                        Dim newElement As PDF.Element = eb.CreateForm(pg, toDoc)
                        toWriter.WriteElement(newElement)
                        _tracer.LogInfo("Begin form recursion")
                        ' FormBegin moves the shared reader into the result's form, and the
                        ' recursion writes that content through a separate writer on the new
                        ' form's XObject; End returns the reader to the outer stream.
                        fromReader.FormBegin()
                        Using annot_writer As ElementWriter = New ElementWriter()
                            Dim FormXObject As Obj = newElement.GetXObject()
                            annot_writer.Begin(FormXObject, True)
                            copyAllExceptImages(toDoc, pg, annot_writer, frompg, fromReader, eb)
                            annot_writer.[End]()
                        End Using
                        fromReader.[End]()
                        _tracer.LogInfo("End form recursion")
                    ' Any other element kind is skipped.
                    Case Else
                        If Debugger.IsAttached Then elementType.ToString()
                End Select

                elem = fromReader.Next()
            End While
        Catch ex As Exception
            _tracer.LogError(ex)
            _tracer.LogErr("Fehler vernachlässigbar PDF ElementType: {0}", elementType.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Copies graphics state, path flags, path data, text matrix, position adjustment and new-line
    ''' offset from src to dest. Any failure is logged and swallowed, so dest keeps whatever was set
    ''' before the failure.
    ''' </summary>
    Private Sub copyElementAttributes(ByVal src As PDF.Element, ByVal dest As PDF.Element, _
                                      ByVal usefont As PDF.Font, ByVal fontsz As Double, Optional ByVal bInvisibleText As Boolean = False)

        Dim ele As Element
        Dim gsDest As GState
        Dim gsSrc As PDF.GState
        Dim pdfd As PathData

        Try
            ele = dest
            gsDest = ele.GetGState()
            gsSrc = src.GetGState

            ' Graphics state is copied first, so the font and render mode are in place before the
            ' text matrix is applied and metrics are recalculated.
            copyGStates(gsSrc, gsDest, usefont, fontsz, bInvisibleText)
            ele.SetPathStroke(src.IsStroked)
            ele.SetClipWindingFill(src.IsClipWindingFill)
            ele.SetWindingFill(src.IsWindingFill)
            ele.SetPathFill(src.IsFilled)
            ele.SetPathClip(src.IsClippingPath)
            pdfd = src.GetPathData
            ' Path data is copied only when the source has at least one path operator; text
            ' elements normally have none, so this branch is skipped for them.
            If Not IsNothing(pdfd) AndAlso pdfd.operators.Length > 0 Then
                System.Diagnostics.Debugger.Break()

                ele.SetPathData(pdfd)
            End If
            If src.HasTextMatrix Then
                Try
                    ele.SetTextMatrix(src.GetTextMatrix)
                    ' Metrics are recalculated after the matrix change so the element's reported
                    ' position and size follow the new matrix.
                    ele.UpdateTextMetrics()
                Catch ex As Exception
                    _tracer.LogError(ex)
                    Debugger.Break()
                End Try
            End If
            ele.SetPosAdjustment(src.GetPosAdjustment)
            Dim dx As Double 'offsets | returns offsets
            Dim dy As Double 'offsets | returns offsets
            ' dx and dy are filled by reference from the source and then applied unchanged to
            ' dest.
            src.GetNewTextLineOffset(dx, dy)
            ele.SetNewTextLineOffset(dx, dy)
            ele = Nothing
        Catch ex As Exception
            _tracer.LogError(ex)
            System.Diagnostics.Debugger.Break()
        End Try
    End Sub


    ''' <summary>
    ''' Copies graphics state settings from gsSrc into gsDest one by one; the font is replaced only
    ''' when usefont is given, and bInvisibleText overrides the source render mode.
    ''' </summary>
    Private Sub copyGStates(ByVal gsSrc As GState, _
                            ByVal gsDest As GState, _
                            ByVal usefont As PDF.Font, ByVal fontsz As Double, _
                            Optional ByVal bInvisibleText As Boolean = False)
        Dim dest As pdftron.PDF.GState = gsDest
        ' With no font given, as for new lines and bare text begins, dest keeps the font the
        ' builder gave it.
        If Not IsNothing(usefont) Then
            dest.SetFont(usefont, fontsz)
        End If
        dest.SetAISFlag(gsSrc.GetAISFlag)
        dest.SetFillColorSpace(gsSrc.GetFillColorSpace)
        dest.SetStrokeColorSpace(gsSrc.GetStrokeColorSpace)
        Dim mtx As pdftron.Common.Matrix2D
        mtx = gsSrc.GetSoftMaskTransform
        If mtx.m_a + mtx.m_b + mtx.m_c + mtx.m_d + mtx.m_h + mtx.m_v > 0 Then
            Debugger.Break()
        End If
        dest.SetTransform(gsSrc.GetTransform)
        dest.SetHalftone(gsSrc.GetHalftone)
        dest.SetTransferFunct(gsSrc.GetTransferFunct)
        dest.SetUCRFunct(gsSrc.GetUCRFunct)
        dest.SetBlackGenFunct(gsSrc.GetBlackGenFunct)
        dest.SetSmoothnessTolerance(gsSrc.GetSmoothnessTolerance)
        dest.SetAutoStrokeAdjust(gsSrc.GetAutoStrokeAdjust)
        dest.SetOverprintMode(gsSrc.GetOverprintMode)
        dest.SetFillOverprint(gsSrc.GetFillOverprint)
        dest.SetStrokeOverprint(gsSrc.GetStrokeOverprint)
        dest.SetSoftMask(gsSrc.GetSoftMask)
        dest.SetStrokeOpacity(gsSrc.GetStrokeOpacity)
        ' Pattern and color are set together, so a pattern fill or stroke from the source stays
        ' paired with its color.
        dest.SetStrokeColor(gsSrc.GetStrokePattern, gsSrc.GetStrokeColor)
        dest.SetBlendMode(gsSrc.GetBlendMode)
        dest.SetFillColor(gsSrc.GetFillPattern, gsSrc.GetFillColor)
        dest.SetRenderingIntent(gsSrc.GetRenderingIntent)
        dest.SetTextKnockout(gsSrc.IsTextKnockout)
        dest.SetTextRise(gsSrc.GetTextRise)
        ' Invisible mode is what lets the merged recognition text sit on top of the page image
        ' without being drawn.
        If bInvisibleText Then
            dest.SetTextRenderMode(GState.TextRenderingMode.e_invisible_text)
        Else
            dest.SetTextRenderMode(gsSrc.GetTextRenderMode)
        End If
        dest.SetLeading(gsSrc.GetLeading)
        dest.SetHorizontalScale(gsSrc.GetHorizontalScale)
        dest.SetWordSpacing(gsSrc.GetWordSpacing)
        dest.SetCharSpacing(gsSrc.GetCharSpacing)
        dest.SetMiterLimit(gsSrc.GetMiterLimit)
        dest.SetLineWidth(gsSrc.GetLineWidth)
        dest.SetLineJoin(gsSrc.GetLineJoin)
        dest.SetLineCap(gsSrc.GetLineCap)
        dest.SetFlatness(gsSrc.GetFlatness)
        dest.SetDashPattern(gsSrc.GetDashes, gsSrc.GetPhase)
        dest.SetFillOpacity(gsSrc.GetFillOpacity)
        dest = Nothing

    End Sub

#End Region

#Region "IDisposable Support"
    ''' <summary>
    ''' Records only that Dispose ran; the class holds no open PDF resources between calls, so there
    ''' is nothing else to release.
    ''' </summary>
    Private disposedValue As Boolean ' So ermitteln Sie überflüssige Aufrufe

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
        End If
        Me.disposedValue = True
    End Sub

    ' Visual Basic fügt diesen Code hinzu, um das Verwerfen richtig zu implementieren.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Ändern Sie diesen Code nicht. Fügen Sie oben in Dispose(ByVal disposing As Boolean) Bereinigungscode ein.
        Dispose(True)
    End Sub
#End Region

End Class
End Namespace

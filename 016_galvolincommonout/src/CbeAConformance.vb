' Classifies a PDF file into a combination of conformance flags, and wraps conversions that make a
' PDF searchable, PDF/A-conformant or font-embedded. Every checkPDF and checkPDFPure overload ends
' in the checkPDFPure that takes pdfSpec. That method combines a searchability test, the PDF/A
' specification reported by the PDF library, and text, image, font and signature queries on the
' opened document. The conversion functions write their results to new temporary .pdf files,
' either through the nested proxy or through the font-embedding helper. They return an empty
' string when no output was produced, so callers must test the returned path.
Option Strict On
Option Explicit On
Imports galvolin.common.ramain
Imports galvolin.common.contracts

Public Class CbeAConformance
    ''' <summary>
    ''' Shared by every method here, including the nested proxy class, so all trace lines are
    ''' written under the name CbeAConformance.
    ''' </summary>
    Private Shared _tracer As New clsTraceNet("CbeAConformance")
    ''' <summary>
    ''' Check Result State
    ''' </summary>
    <Flags()> Public Enum EnumbeAConformanceFlags
        None = 0
        PDF_A = 1
        EmbeddedFont = 2
        Searchable = 4
        ''' <summary>
        ''' Full is 1 Or 2 Or 4 = 7, so HasFlag(Full) is true only when PDF_A, EmbeddedFont and
        ''' Searchable are all set. checkPDFPure never assigns Full directly.
        ''' </summary>
        Full = (PDF_A Or EmbeddedFont Or Searchable)
        ''' <summary>
        ''' checkPDFPure replaces the whole result with Failed on any exception, so from that method
        ''' Failed never appears together with other bits.
        ''' </summary>
        Failed = 8
        PartlySearchable = 16
        SearchableByOCR = 32
        PartlyEmbeddedFont = 64
        NoFontFound = 128
        HasImage = 256
        HasText = 512
        HasDigitalSignature = 1024
        RAM_PDF_A_Conformed = 2048
        e009_2_1_0_Das_Dokument_im_Textspeicher_ist_nicht_OCR_konform_Erkennung_wird_empfohlen = 4096
        e018_2_1_5_1_1_Das_Dokument_im_Textspeicher_ist_nicht_OCR_konform_Erkennung_wird_empfohlen = 8192
        ' Names the DMS (004) reads the result under.
        isPDFA = PDF_A
        checkError = Failed
    End Enum


    ''' <summary>
    ''' Returns the specification reported by the PDF library. It returns Nothing, which is the
    ''' enum's zero value, when the document instance does not implement IPdfACompliance or when
    ''' GetSpecification returns no value. The document itself is never opened here.
    ''' </summary>
    Public Shared Function getPDFSpec(sPDFFile As String, Optional sPassWd As String = "") As PDFSpecification
        Dim spec As PDFSpecification = Nothing
        Using oPDF As IExistingPDFFileDocument = GeneralPDFLib.CreateExistingPDFFileDocumentInstance
            Dim vPDFACompliance = TryCast(oPDF, IPdfACompliance)
            If (vPDFACompliance IsNot Nothing) Then
                Dim oPDFSpec As PDFSpecification? = vPDFACompliance.GetSpecification(sPDFFile, sPassWd)
                If (oPDFSpec.HasValue) Then
                    spec = oPDFSpec.Value
                End If
            End If
        End Using
        Return spec

    End Function

    Public Shared Function checkPDF(
                                   sPDFFile As String,
                                   ByRef pdfSpec As PDFSpecification,
                                   Optional sPassWd As String = "") _
                                    As EnumbeAConformanceFlags

        ' Runs the same check as checkPDFPure, with pdfSpec passed on ByRef so the caller receives
        ' the detected specification.
        Return checkPDFPure(sPDFFile, pdfSpec, sPassWd)

    End Function

    Public Shared Function checkPDFPure(
                                   sPDFFile As String,
                                   ByRef pdfSpec As PDFSpecification,
                                   Optional sPassWd As String = "") _
                                    As EnumbeAConformanceFlags

        Dim eFlags As EnumbeAConformanceFlags = EnumbeAConformanceFlags.None
        ' A Nothing password becomes empty, so the IsNullOrEmpty test after Open skips
        ' CheckPassword and the trace shows an empty value.
        If sPassWd Is Nothing Then
            sPassWd = String.Empty
        End If
        _tracer.funcIn("File: {0}, Passwort: {1}", sPDFFile, sPassWd)

        Try
            ' Searchability is decided before the document is opened. This is the only source of
            ' the Searchable bit, and the PartlySearchable/SearchableByOCR choice further down
            ' depends on it.
            If FileConversion.isPDFSearchable(sPDFFile, False) Then
                eFlags = eFlags Or EnumbeAConformanceFlags.Searchable
            End If
            Using oPDF As IExistingPDFFileDocument = GeneralPDFLib.CreateExistingPDFFileDocumentInstance
                Dim vPDFACompliance = TryCast(oPDF, IPdfACompliance)
                ' When the document does not implement IPdfACompliance, pdfSpec keeps the caller's
                ' value and neither PDF_A nor RAM_PDF_A_Conformed is set.
                If (vPDFACompliance IsNot Nothing) Then
                    Dim oPDFSpec As PDFSpecification? = vPDFACompliance.GetSpecification(sPDFFile, sPassWd)
                    ' Comparing a Nullable that has no value yields Nothing, which If treats as
                    ' False, so PDF_A stays unset.
                    If (oPDFSpec >= PDFSpecification.PDFA_999) Then
                        eFlags = eFlags Or EnumbeAConformanceFlags.PDF_A
                    End If
                    ' If GetSpecification returned no value, .Value throws and the Catch turns the
                    ' whole result into Failed.
                    pdfSpec = oPDFSpec.Value
                    ' The range is inclusive: a specification value of 5095 or 66535 sets
                    ' RAM_PDF_A_Conformed, while 5094 does not. This test is independent of the
                    ' PDF_A test above.
                    If CInt(pdfSpec) >= 5095 AndAlso
                            CInt(pdfSpec) <= 66535 Then
                        eFlags = eFlags Or EnumbeAConformanceFlags.RAM_PDF_A_Conformed
                    End If
                End If

                oPDF.Open(sPDFFile)
                ' The password is checked only after Open, and only when one was given.
                If Not String.IsNullOrEmpty(sPassWd) Then
                    oPDF.CheckPassword(sPassWd)
                End If
                Dim bHasText As Boolean = oPDF.HasText
                Dim bHasImage As Boolean = oPDF.HasImages

                If bHasText Then
                    eFlags = eFlags Or EnumbeAConformanceFlags.HasText
                End If

                If bHasImage Then
                    eFlags = eFlags Or EnumbeAConformanceFlags.HasImage
                End If

                ' If the document has no non-embedded or Type3 fonts, it gets EmbeddedFont when it
                ' has text and NoFontFound when it has none. A mix of embedded and non-embedded
                ' fonts gives PartlyEmbeddedFont. Only non-embedded or Type3 fonts with no text
                ' gives NoFontFound; with text, no font bit is set at all.
                If Not oPDF.HasNonEmbeddedOrType3Fonts Then
                    If Not bHasText Then
                        eFlags = eFlags Or EnumbeAConformanceFlags.NoFontFound
                    Else
                        eFlags = eFlags Or EnumbeAConformanceFlags.EmbeddedFont
                    End If
                ElseIf oPDF.HasAnyEmbeddedFonts Then
                    eFlags = eFlags Or EnumbeAConformanceFlags.PartlyEmbeddedFont
                ElseIf Not bHasText Then

                    eFlags = eFlags Or EnumbeAConformanceFlags.NoFontFound
                End If

                ' An unsearchable file with text adds PartlySearchable, and a searchable file with
                ' images adds SearchableByOCR. A searchable file without images, or an
                ' unsearchable file without text, adds neither.
                If Not eFlags.HasFlag(EnumbeAConformanceFlags.Searchable) AndAlso bHasText Then
                    eFlags = eFlags Or EnumbeAConformanceFlags.PartlySearchable
                ElseIf eFlags.HasFlag(EnumbeAConformanceFlags.Searchable) AndAlso bHasImage Then
                    eFlags = eFlags Or EnumbeAConformanceFlags.SearchableByOCR
                End If

                If oPDF.HasDigitalSignature Then
                    eFlags = eFlags Or EnumbeAConformanceFlags.HasDigitalSignature
                End If
                oPDF.Close()
            End Using

        Catch ex As Exception
            eFlags = EnumbeAConformanceFlags.Failed
            _tracer.LogError(ex)
        Finally
            ' Runs on both success and failure, so each call logs its final flags.
            _tracer.funcOut("File: {0}, Result: {1}", sPDFFile, eFlags)
        End Try

        Return eFlags
    End Function

    Public Shared Function checkPDFPure(
                                   sPDFFile As String,
                                   Optional sPassWd As String = "") _
                                    As EnumbeAConformanceFlags

        ' The literal is passed to a ByRef parameter, so VB passes a temporary and the detected
        ' specification is thrown away.
        Return checkPDFPure(sPDFFile, CType(0, PDFSpecification), sPassWd)

    End Function


    Public Shared Function checkPDF(
                                   sPDFFile As String,
                                   Optional sPassWd As String = "") _
                                    As EnumbeAConformanceFlags

        ' Runs the identical check to the checkPDFPure overload without pdfSpec.
        Return checkPDFPure(sPDFFile, CType(0, PDFSpecification), sPassWd)

    End Function

    ''' <summary>
    ''' Runs OCR on the input, then converts the OCR output to PDF/A with font embedding. It returns
    ''' the PDF/A file, or the OCR file when the conversion yields nothing, or an empty string when
    ''' OCR produced no file. Exceptions from the OCR step reach the caller, because there is no
    ''' Catch.
    ''' </summary>
    Public Shared Function createSearchablePDF(sPDFFile As String) As String
        Dim sOutFile As String = String.Empty
        _tracer.funcIn("Input: {0}", sPDFFile)
        Dim sOCRPDFFile As String = String.Empty

        Try
            _tracer.LogInfo("Durchsuchbarmachung: {0}", sOCRPDFFile)
            sOCRPDFFile = OCRInfoBase.createSearchablePDF(sPDFFile)
        Finally
            ' Finally also runs after an OCR exception; sOCRPDFFile is then still empty, so
            ' nothing is converted or deleted.
            If (IO.File.Exists(sOCRPDFFile)) Then
                _tracer.LogInfo("PDF/A + Schrifteinbettung: {0}", sOCRPDFFile)
                sOutFile = CPDFTronBasedProxy.createPDFA(sOCRPDFFile, True)
                If String.IsNullOrEmpty(sOutFile) Then
                    'Auf toten Lauf lösen, zb PDFacts kann nicht alle PDFs konvertieren
                    sOutFile = sOCRPDFFile
                    ' Clearing the path stops the delete below from removing the file that is now
                    ' being returned.
                    sOCRPDFFile = Nothing
                End If
            End If

            ' The intermediate OCR file is deleted only when the PDF/A conversion produced its own
            ' output.
            If (Not String.IsNullOrEmpty(sOCRPDFFile)) Then General.FileSystem.KillFile(sOCRPDFFile, False)
        End Try
        _tracer.funcOut("Input: {0}, Output: {1}", sPDFFile, sOutFile)
        Return sOutFile
    End Function

    Public Shared Function createPDFA(sPDFFile As String) As String
        Dim sOutFile As String = String.Empty
        _tracer.funcIn("Input: {0}", sPDFFile)
        ' The searchable tag is read from the input before conversion, and it is written onto the
        ' new file only when conversion produced one.
        Dim bIsSearchable As Boolean = FileConversion.IsPDFTaggedAsSearchable(sPDFFile)
        sOutFile = CPDFTronBasedProxy.createPDFA(sPDFFile, True)

        If Not (String.IsNullOrEmpty(sOutFile)) Then
            If (bIsSearchable) Then
                FileConversion.PDFTaggedAsSearchable(sOutFile, False)
            End If
        End If

        _tracer.funcIn("Input: {0}, Output: {1}", sPDFFile, sOutFile)
        Return sOutFile
    End Function


    Public Shared Function embedFonts(sPDFFile As String) As String
        Dim sOutFile As String = String.Empty
        _tracer.funcIn("Input: {0}", sPDFFile)
        ' The searchable tag is read before embedding and copied onto the proxy's output file.
        Dim bIsSearchable As Boolean = FileConversion.IsPDFTaggedAsSearchable(sPDFFile)
        sOutFile = CPDFTronBasedProxy.EmbedFont(sPDFFile)
        If (bIsSearchable) Then
            FileConversion.PDFTaggedAsSearchable(sOutFile, False)
        End If
        _tracer.funcIn("Input: {0}, Output: {1}", sPDFFile, sOutFile)
        Return sOutFile
    End Function

    Public Shared Function getFontEmbeddingInfos(sPDFFile As String) As List(Of PDFTronLib.PDFFontEmbedding.FontEmbeddingInfo)
        _tracer.funcIn(sPDFFile)
        ' This empty list is replaced by the list returned from getFontEmbeddingInfo.
        Dim lstResult As New List(Of PDFTronLib.PDFFontEmbedding.FontEmbeddingInfo)

        Using oFEH As New PDFTronLib.PDFFontEmbedding
            lstResult = oFEH.getFontEmbeddingInfo(sPDFFile)
        End Using
        _tracer.funcOut("{0} Fonts gefunden in {1}", lstResult.Count, sPDFFile)
        Return lstResult
    End Function

    ''' <summary>
    ''' Embeds fonts with default, Type1 and Windows substitutes enabled, writing to a new temporary
    ''' .pdf. It returns that path only if the file exists, otherwise an empty string, and it logs
    ''' errors instead of throwing them.
    ''' </summary>
    Public Shared Function embedFontsPure(sPDFFile As String) As String
        Dim sOutFile As String = String.Empty
        _tracer.funcIn(sPDFFile)
        Try
            ' GetTempFileName creates an empty file to reserve a unique name. That file is deleted
            ' and .pdf is appended, giving a path such as tmp1A2B.tmp.pdf.
            Dim sOutFilePDF As String = IO.Path.GetTempFileName()
            If (IO.File.Exists(sOutFilePDF)) Then
                General.FileSystem.KillFile(sOutFilePDF, False)
            End If
            sOutFilePDF &= ".pdf"
            Using oPDFFontEmbedding As New PDFTronLib.PDFFontEmbedding
                oPDFFontEmbedding.UseDefaultFontSubtitutes = True
                oPDFFontEmbedding.UseType1FontSubtitutes = True
                oPDFFontEmbedding.UseWindowsFontSubtitutes = True
                oPDFFontEmbedding.embedFonts(sPDFFile, sOutFilePDF)
            End Using
            If (IO.File.Exists(sOutFilePDF)) Then
                sOutFile = sOutFilePDF
            End If
        Catch ex As Exception
            _tracer.LogError(ex)
        End Try

        _tracer.funcOut("Result: {0}", sOutFile)
        Return sOutFile
    End Function

    ''' <summary>
    ''' Both proxy methods follow the same steps: reserve a temporary name, call the library, log
    ''' any exception, and return the output path only if a file was written.
    ''' </summary>
    Friend Class CPDFTronBasedProxy
        Public Shared Function createPDFA(sPDFFile As String, bEmbedFont As Boolean) As String
            Dim sOutFilePDF As String = IO.Path.GetTempFileName()
            If (IO.File.Exists(sOutFilePDF)) Then
                General.FileSystem.KillFile(sOutFilePDF, False)
            End If
            sOutFilePDF &= ".pdf"
            Try
                ' The target is always PDFA_999, the same threshold that checkPDFPure uses to set
                ' PDF_A.
                PDFTronLib.PDFTronBased._SaveAsPdfA(sPDFFile, sOutFilePDF, PDFSpecification.PDFA_999, bEmbedFont)
            Catch ex As Exception
                _tracer.LogError(ex)
            End Try
            If Not (IO.File.Exists(sOutFilePDF)) Then sOutFilePDF = String.Empty
            Return sOutFilePDF
        End Function
        Public Shared Function EmbedFont(sPDFFile As String) As String
            Dim sOutFilePDF As String = IO.Path.GetTempFileName()
            If (IO.File.Exists(sOutFilePDF)) Then
                General.FileSystem.KillFile(sOutFilePDF, False)
            End If
            sOutFilePDF &= ".pdf"
            Try
                PDFTronLib.PDFTronBased._EmbedFonts(sPDFFile, sOutFilePDF)
            Catch ex As Exception
                _tracer.LogError(ex)
            End Try
            ' When FontEmbeddingProcOn equals OK and embedding wrote nothing, the input is copied
            ' unchanged so callers still get a file. Otherwise a failed embedding returns an empty
            ' string.
            If (General.COutputRuntimeOption.FontEmbeddingProcOn = PDFTronLib.COnOff.OK AndAlso Not (IO.File.Exists(sOutFilePDF))) Then
                IO.File.Copy(sPDFFile, sOutFilePDF)
            End If
            If Not (IO.File.Exists(sOutFilePDF)) Then sOutFilePDF = String.Empty

            Return sOutFilePDF
        End Function

    End Class
    End Class
